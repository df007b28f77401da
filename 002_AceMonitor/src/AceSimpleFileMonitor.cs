using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;  // needed for the Marshal methods
using System.Runtime.CompilerServices;
using System.Threading;  // needed for delay loop
using System.IO;

namespace AceMonitor
{
    [Guid("B8E2F8AA-5305-4640-B332-F32CB68EBE91"),
    ProgId("AceMonitor.AceSimpleFileMonitor.5"),
    ComSourceInterfaces(typeof(IMonitorEvents))]
    public class AceSimpleFileMonitor: IAceSimpleFileMonitor
    {     
        
        // first define any events being published by this class
        public event fileChangedDelegate fileChanged;
        public event fileRenamedDelegate fileRenamed;

        //define the data structures

        //contains the File's .Net path and File name sepcification for watching
        // valid examples: 
        //              fileNameAndExt = "myDocument.doc", "*.doc"
        protected ArrayList _fileList;

        //contains only the extension and its path of the files added.
        //._pathExtensionList is searched by file events from a filewatcher 
        //   ensures that a file watcher is not created for each file added.
        //valid examples: 
        //              path = c:\Documents And Settings\user\My Documents\My Music
        //              extension = .mp3
        protected ArrayList _pathExtensionList;      
        //When startMonitoring is first run, stopMonitoring is first run or the list of files already monitored is
        //cleared we can set this value
        protected Boolean _monitoring;
        //Component method onChanged will retry, up to _appBusyErrorRetry limit, when 
        //      the correct event is triggered but the event fails because target file 
        //      extension is opened by another application while the event is firing
        protected Int32 _appBusyErrorRetry;
            
        //constructor
        public AceSimpleFileMonitor()
        {
            _fileList = new ArrayList();
            _pathExtensionList = new ArrayList();
            _monitoring = false;
            _appBusyErrorRetry = 0;
        }


        //CLASS METHODS

        //method addFile
        //param fileNameAndPath
        //method returns success?
        public Boolean addFile(String fileNameAndPath)
        {
            if (fileNameAndPath.Length <= 0) return false;
            String fileNameAndPathLower = fileNameAndPath.ToLower();
            String path = Path.GetDirectoryName(fileNameAndPathLower);
            String ext = Path.GetExtension(fileNameAndPathLower);
            // A bare file name has no directory, and a name with no extension has no ext. Both are
            // rejected, because every watcher is keyed on a folder plus extension. A null argument
            // throws on the Length check above rather than returning false.
            if ((path.Length <= 0) || (ext.Length <= 0)) return false; //not [path+ext] no wildcards allowed [by design]

            //check for the exact fileNameAndExt in the array list if it exists do nothing return true
            foreach (FileNameReadOnlyPair f in _fileList)
                if (f.fileNameAndPath == fileNameAndPathLower) return true;
            FileNameReadOnlyPair newFile = new FileNameReadOnlyPair();
            newFile.fileNameAndPath = fileNameAndPathLower;
            // The read-only state is recorded now, so a later Changed event can tell whether the
            // attribute flipped. A file that is missing is recorded as not read-only, so if it is
            // later created read-only, the first Changed event reports ReadOnly_on.
            if (File.Exists(fileNameAndPath))
                newFile.ReadOnlyAttrib = ((Int32)File.GetAttributes(fileNameAndPath) & 1) == 1;
            else
                newFile.ReadOnlyAttrib = false;
            _fileList.Add(newFile);

            //look for a watcher with this path and extension if exists increment its number being used
            //if  ! then create a new watcher... and append it to list

            Boolean found = false;
            // Every folder and extension pair that matches bumps its reference count. Watchers are
            // shared per pair, so adding "c:\a\x.doc" and then "c:\a\y.doc" leaves one watcher
            // with numUsing 2.
            for (Int32 i = 0; i < _pathExtensionList.Count; i++)
                if (_pathExtensionList[i].GetType() == typeof(PathExtensionWatcher))
                {
                    PathExtensionWatcher pew = (PathExtensionWatcher)_pathExtensionList[i];
                    if ((pew.path == path) && (pew.ext == ext)) { found = true; pew.numUsing++; }
                }
            if (!found)
            {
                PathExtensionWatcher newWatcher = new PathExtensionWatcher();
                // For example, ext ".mp3" becomes the filter "*.mp3".
                String extFilter = String.Format("*{0}", Path.GetExtension(fileNameAndPath));
                newWatcher.watcher = new FileSystemWatcher(Path.GetDirectoryName(fileNameAndPath), extFilter);

                //==========
                // this is the part to get the Read-Only watcher            

                newWatcher.watcher.NotifyFilter = NotifyFilters.FileName
                    | NotifyFilters.Attributes
                    | NotifyFilters.LastWrite;

                // Add event handlers.
                newWatcher.watcher.Created 
                    += new FileSystemEventHandler(onChanged);
                newWatcher.watcher.Deleted 
                    += new FileSystemEventHandler(onChanged);
                newWatcher.watcher.Renamed 
                    += new RenamedEventHandler(onRenamed);

                // These both caught the Read-Only file attribute change, though
                // it also catches date change, etc, which are not needed.
                newWatcher.watcher.Changed 
                    += new FileSystemEventHandler(onChanged);
                //==========
                
                newWatcher.path = path;
                newWatcher.ext = ext;
                newWatcher.numUsing = 1;
                _pathExtensionList.Add(newWatcher);
                // A watcher added before startMonitoring stays disabled until that call. One added
                // after it starts right away.
                if (_monitoring) newWatcher.watcher.EnableRaisingEvents = true;
            }
            return true;
        }

        //method onChanged
        //param source
        //param e
        //method returns nothing
        //this method monitors changes to all files with the path 
        public void onChanged(object source, FileSystemEventArgs e)
        {
            //event caused by file extension watcher
            //IMPORTANT .. an event will fire when ANY file extension with the same extension becomes changed..
            // will not fire events on conditions such as to folders

            
            FileNameReadOnlyPair TargetFile = null;
            //scan the list of known files in the path with that extension to see if 
            //the file that caused this event is one we are interested in..
            foreach (FileNameReadOnlyPair o in _fileList.ToArray())
                if (e.FullPath.ToLower() == o.fileNameAndPath) TargetFile = o;
            // A watcher covers every file with its extension in the folder, so events for files
            // that were never added are ignored here. Paths are compared in lower case because
            // every stored path is lower case. The list is copied first: a host may add or remove
            // files on its own thread while this event runs on the watcher's.
            if (TargetFile == null) return;  //we are not interested in changes that do not occur to files contained in the this._fileList
            try
            {
            switch (e.ChangeType)
            {
                case WatcherChangeTypes.Deleted:
                    // If no host has subscribed, the event field is null. The resulting exception
                    // is swallowed by the bare catch below.
                    fileChanged(TargetFile.fileNameAndPath, MonitorChangeType.Deleted);
                    break;
                case WatcherChangeTypes.Created:
                    fileChanged(TargetFile.fileNameAndPath, MonitorChangeType.Created);
                    break;
                case WatcherChangeTypes.Changed:

                    // If the file is already gone when a Changed event arrives, nothing is
                    // reported.
                    if (File.Exists(e.FullPath))
                    {

                        // The attribute value is compared with the stored flag, so a Changed event
                        // that leaves read-only as it was is reported as a plain Changed. One that
                        // flips it is reported only as ReadOnly_on or ReadOnly_off. Masking bit 1
                        // tests FileAttributes.ReadOnly.
                        if (TargetFile.ReadOnlyAttrib !=
                            (((Int32)File.GetAttributes(e.FullPath) & 1) == 1))
                        {
                            // if we are here, the value for readonly has changed (BOOL)
                            TargetFile.ReadOnlyAttrib =
                                (((Int32)File.GetAttributes(e.FullPath) & 1) == 1);

                            // now tell caller whether it has become Readonly or not anymore
                            if (TargetFile.ReadOnlyAttrib)
                            {
                                // this is when it has become ReadOnly
                                fileChanged(TargetFile.fileNameAndPath, MonitorChangeType.ReadOnly_on);
                            }
                            else
                            {
                                // this is when it has been Un-ReadOnly'd
                                fileChanged(TargetFile.fileNameAndPath, MonitorChangeType.ReadOnly_off);
                            }
                        }
                        else
                        {
                            //else we are here, and is just a plain ole change to
                            // the document (BOOL), not a ReadOnly attrib change
                            fileChanged(TargetFile.fileNameAndPath, MonitorChangeType.Changed);
                        }
                    }

                    break;
            }
            // The counter is shared by every watcher and both handlers, so a success anywhere
            // resets it. Events raised at the same time on different watcher threads can therefore
            // share one retry budget.
            _appBusyErrorRetry = 0;
           } //end try
           catch (COMException comEx)
           {
            // Only this COM error code is retried, by sleeping 100 ms and calling onChanged again
            // on the same thread. After 100 retries, about 10 seconds, the event is dropped. Any
            // other COM error also drops it, and the counter is reset so the next event starts
            // from zero.
            if ((_appBusyErrorRetry < 100) && (comEx.ErrorCode == unchecked((Int32)0x8001010A)))
                {
                    Thread.Sleep(100); //100msec delay then try again
                    _appBusyErrorRetry++;
                    this.onChanged(source, e);                
                }
            else
                _appBusyErrorRetry = 0;
             }
           catch {}
        } //onChanged method ends

        //method onRenamed
        //param source
        //param e
        //method returns nothing
        //when a watched file has been renamed
        public void onRenamed(object source, RenamedEventArgs e)
        {
            // Either the new or the old name can match a watched file. At most one rename event is
            // sent, because of the break. The stored path is not updated, so a file that has been
            // renamed away is still watched under its old name.
            foreach (FileNameReadOnlyPair o in _fileList.ToArray())
                if ((e.FullPath.ToLower() == o.fileNameAndPath) || (e.OldFullPath.ToLower() == o.fileNameAndPath))
                {
                    //we found the file we are interested in
                    try
                    {
                        fileRenamed(e.FullPath.ToLower(), e.OldFullPath.ToLower());
                        _appBusyErrorRetry = 0;
                    }
                    catch (COMException comEx)
                    {
                        // This uses the same retry rule as onChanged: once retries run out, or the
                        // error is a different COM error, the event is dropped, as nothing on the
                        // watcher's thread could handle it.
                        if ((_appBusyErrorRetry < 100) && (comEx.ErrorCode == unchecked((Int32)0x8001010A)))
                        {
                            Thread.Sleep(100); //100msec delay then try again
                            _appBusyErrorRetry++;
                            this.onRenamed(source, e);
                        }
                        else
                            _appBusyErrorRetry = 0;
                    }
                    catch {}
                    break;
                }
        }

        //method removeFile
        //param fileNameAndPath
        //method returns
        public Boolean removeFile(String fileNameAndPath)
        {
            if (fileNameAndPath.Length <= 0) return false;
            String fileNameAndPathLower = fileNameAndPath.ToLower();
            FileNameReadOnlyPair existing = null;
            foreach (FileNameReadOnlyPair f in _fileList)
                if (f.fileNameAndPath == fileNameAndPathLower) existing = f;
            if (existing == null) return false;
            _fileList.Remove(existing);

            // The folder and extension are derived the same way as in addFile, so they find the
            // watcher that the matching add counted.
            String path = Path.GetDirectoryName(fileNameAndPathLower);
            String ext = Path.GetExtension(fileNameAndPathLower);
            
            for (Int32 i = 0; i < this._pathExtensionList.Count; i++)
                if (this._pathExtensionList[i].GetType() == typeof(PathExtensionWatcher))
                {
                    PathExtensionWatcher pew = (PathExtensionWatcher)this._pathExtensionList[i];
                    if ((pew.path == path) && (pew.ext == ext))
                    {
                        //found one..
                        if (pew.numUsing > 1) pew.numUsing--;
                        else
                        {
                            pew.watcher.EnableRaisingEvents = false;
                            // Removing at index i shifts the next item into slot i, and the loop
                            // then skips it. This cannot miss a match, because addFile never adds
                            // a second watcher for the same pair.
                            _pathExtensionList.RemoveAt(i);
                        }
                    }
                }
            return true;
        }

        //method removeAllFiles()
        //method description this method removes all files being monitored
        public Boolean removeAllFiles()
        {
            // Old watchers are disabled before the lists are replaced. Otherwise their handlers
            // would keep firing against the new, empty file list. _monitoring keeps its value, so
            // files added afterward start at once if monitoring was on.
            foreach (PathExtensionWatcher pew in _pathExtensionList)
                pew.watcher.EnableRaisingEvents = false;
            _fileList = new ArrayList();
            _pathExtensionList = new ArrayList();
            return true;
        }

        //method startMonitoring()
        //method description this method is where you begin monitoring
        public void startMonitoring()
        {
            // Only watchers that already exist are enabled here. Ones added later rely on the
            // _monitoring flag set below.
            foreach (PathExtensionWatcher pew in _pathExtensionList)
                pew.watcher.EnableRaisingEvents = true;
            _monitoring = true;
        }

        //method stopMonitoring()
        //method description this method is where you stop monitoring
        public void stopMonitoring()
        {
            foreach (PathExtensionWatcher pew in _pathExtensionList)
                pew.watcher.EnableRaisingEvents = false;
            _monitoring = false;
        }

        // method testFire()
        // method description this method is where you can test firing events
        public void testFire()
        {
            // This raises both events with fixed dummy values so a host can check its handlers are
            // wired. It throws if no handler is attached.
            fileRenamed("newfile", "oldFile");
            fileChanged("file", MonitorChangeType.Changed);
        }
    }
    /// <summary>
    /// This is one FileSystemWatcher shared by every watched file with the same folder and
    /// extension. numUsing counts those files.
    /// </summary>
    internal class PathExtensionWatcher
    {
        public String path;
        public String ext;
        public Int32 numUsing;
        public FileSystemWatcher watcher;
    }
    /// <summary>
    /// ReadOnlyAttrib holds the last read-only state seen, which is compared on each Changed event.
    /// </summary>
    internal class FileNameReadOnlyPair
    {
        public String fileNameAndPath;
        public Boolean ReadOnlyAttrib;
    }

    [Guid("FFF3C7DB-7D09-451b-925B-F7C10A396784")]
    public interface IAceSimpleFileMonitor
    {
        Boolean addFile(String fileNameAndPath);
        Boolean removeFile(String fileNameAndPath);
        Boolean removeAllFiles();
        void startMonitoring();
        void stopMonitoring();
        void testFire();
    }

    [Guid("8C61E86F-AC86-43fd-8532-4B7C19DE03DE"),
    InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IMonitorEvents
    {
        /// <summary>
        /// The DispIds must stay stable, because COM hosts bind to events by these numbers. The
        /// event names in the class must match these method names for ComSourceInterfaces to
        /// connect them.
        /// </summary>
        [DispId(1)]
        void fileChanged(String file, MonitorChangeType changeType);
        [DispId(2)]
        void fileRenamed(String file, String oldFile);
    }

    /// <summary>
    /// Renamed is never passed to fileChanged, because renames go through fileRenamed. COM callers
    /// see these as integers, so reordering them changes the values they receive.
    /// </summary>
    public enum MonitorChangeType
    { Changed, Created, Deleted, Renamed, ReadOnly_on, ReadOnly_off };
    
    public delegate void fileChangedDelegate(String file,
        MonitorChangeType changeType);

    public delegate void fileRenamedDelegate(String file,
        String oldFile);
}
