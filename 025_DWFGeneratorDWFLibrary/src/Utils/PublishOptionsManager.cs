using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

using DWFGenerator.DWFLibrary.Utils;

namespace DWFGenerator.DWFLibrary.Utils
{
  /// <summary>
  /// PublishOptionsManager object controls deal with the creation, 
  /// intialization, deserialization and serialization publish options object from/to xml file.
  /// </summary>
  /// 
  internal class PublishOptionsManager
  {
    /// <summary>
    /// Always non-null after construction: the finally block refills it with the six default
    /// categories whenever loading or creating the file did not succeed.
    /// </summary>
    private PublishOptions m_PublishOptions;

    /// <summary>
    /// Constructor - Intialize the PublishOptionsManager object.
    /// </summary>
    public PublishOptionsManager()
    {
      m_PublishOptions = new PublishOptions();
      bool bDeserialized = false;

      // Per-user settings folder under the roaming application data.
      string strVltHomeDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "VaultCommon");

      //get the application current path
      string strCurrentPath = Directory.GetCurrentDirectory();

      string strFileName = "Publish Options.xml";

      // Full path of publish option xml files
      string strUserPublishOptionFileName = Path.Combine(strVltHomeDir, strFileName);
      // Relative to the process working directory, not the assembly folder, so the fallback copy
      // depends on how the host was started.
      string strInstallPublishOptionFileName = Path.Combine(strCurrentPath, strFileName);

      try
      {
        // Check whether user folder has publish option file?
        // If exists, deserialize the object from xml file
        if (File.Exists(strUserPublishOptionFileName))
        {
          // The user file wins even when it is unreadable; the installation copy is then ignored
          // and defaults are used in memory.
          bDeserialized = DeserializeObject(strUserPublishOptionFileName);
        }
        else if (File.Exists(strInstallPublishOptionFileName))
        {
          // If non-admin users run the application for the first time, copy xml file from installation folder to user folder.
          FileInfo publishOptionsInfo = new FileInfo(strInstallPublishOptionFileName);
          // Overwrite is allowed because the user file was just checked to be absent.
          publishOptionsInfo.CopyTo(strUserPublishOptionFileName, true);
          bDeserialized = DeserializeObject(strUserPublishOptionFileName);
        }
        // Neither user nor installation folder has publish option xml file. 
        // Initializing the publish option object and serialize it into xml file. 
        else
        {
          // Writes defaults to the user folder; a write failure still leaves usable defaults in
          // memory through the finally block.
          bDeserialized = CreatePublishOptionsFile(strUserPublishOptionFileName);
        }
      }
      catch (Exception exp)
      {
        // For debug use, tracking the file exception
      }
      finally
      {	// Sometimes, the publish options xml file might be not compatibility with publish option object.
        // If the file is corrupted, intialize the publish option object.
        if (!bDeserialized)
        {
          // Runs after any failure, including exceptions from the copy, so callers never see a
          // null or half-loaded item list.
          InitilizePublishOptionsFileFormat();
        }
      }
    }


    //accessing PublishOptions object
    public PublishOptions PublishOptions
    {
      get
      {
        return m_PublishOptions;
      }

    }

    /// <summary>
    /// Serializer - serialize the publish object to Xml file.
    /// </summary>
    /// <returns>true of false</returns>
    public bool SerializeObject(string strFileName)
    {
      bool bRes = false;

      try
      {
        if (null != m_PublishOptions)
        {
          // Both serialize and deserialize mark the file read-only afterwards, so each read or
          // write clears the attribute first or it fails.
          XmlSerializer serializer = new XmlSerializer(typeof(PublishOptions));
          if (File.Exists(strFileName))
          {
            File.SetAttributes(strFileName, FileAttributes.Normal);
          }
          TextWriter writer = new StreamWriter(strFileName, false);
          serializer.Serialize(writer, m_PublishOptions);
          writer.Close();
          // Marked read-only again; a later call clears the attribute before opening the
          // StreamWriter.
          File.SetAttributes(strFileName, FileAttributes.ReadOnly);
          bRes = true;
        }
        else
        {
          bRes = false;
        }
      }
      catch (Exception exp)
      {
        bRes = false;
      }
      return bRes;
    }

    /// <summary>
    /// Deserializer - deserialize the publish object from Xml file.
    /// </summary>
    /// <returns>true or false</returns>
    public bool DeserializeObject(string strFileName)
    {
      bool bRes = false;

      try
      {
        // Clearing read-only first lets the file be rewritten later; after an exception the file
        // is left writable and the stream stays open.
        File.SetAttributes(strFileName, FileAttributes.Normal);
        FileStream fileStream = new FileStream(strFileName, FileMode.Open);
        XmlSerializer serializer = new XmlSerializer(typeof(PublishOptions));

        // Replaces the whole object, so a file lacking a category makes ItemByID return null for
        // it and SetDWFOptions reports 0x100.
        m_PublishOptions = (PublishOptions)serializer.Deserialize(fileStream);
        File.SetAttributes(strFileName, FileAttributes.ReadOnly);
        fileStream.Close();
        bRes = true;
      }
      catch (Exception exp)
      {
        bRes = false;
      }
      return bRes;
    }


    /// <summary>
    /// Intialize PublishOption object
    /// </summary>
    private void InitilizePublishOptionsFileFormat()
    {
      InvR11Option_2D oR11Option_2D = new InvR11Option_2D();
      InvR11DwfOption_2D oR11DwfOption_2D = new InvR11DwfOption_2D();
      InvR2008Option_2D oR2008Option_2D = new InvR2008Option_2D();
      InvR11Option_3D oR11Option_3D = new InvR11Option_3D();
      InvR11DwfOption_3D oR11DwfOption_3D = new InvR11DwfOption_3D();
      InvR2008Option_3D oR2008Option_3D = new InvR2008Option_3D();

      // ItemByID matches these by ID; each constructor sets its own category ID.
      PublishOption[] arryItems = { oR11Option_2D, oR11DwfOption_2D, oR2008Option_2D, 
                                    oR11Option_3D, oR11DwfOption_3D, oR2008Option_3D};

      m_PublishOptions.Items = arryItems;
    }

    /// <summary>
    /// Intialize and serialize the publish option object to xml file
    /// </summary>
    /// <returns>true or false</returns>
    private bool CreatePublishOptionsFile(string strFileName)
    {
      bool bRes = false;

      InitilizePublishOptionsFileFormat();

      // Returns false when the write fails; the items set above remain in memory either way.
      bRes = SerializeObject(strFileName);

      return bRes;
    }
  }
}
