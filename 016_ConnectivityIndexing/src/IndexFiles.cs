/*
 * Reads a file's properties through a property-filter wrapper and turns them into a FileProperties
 * collection. Index asks the wrapper to load the properties of one path, then fetches them as
 * parallel arrays where index i describes one property in every array. For each index it converts
 * the value according to its numeric variant type and copies the descriptive columns into a new
 * FileProperty. A property with an unlisted type or any failing cast is skipped rather than
 * failing the whole call. A struct of private per-property fields is declared alongside.
 */
using System;
using PropFilterWrapperLib;


namespace Connectivity.Indexing
{
    /// <summary>
    /// Index is static, so callers need no instance of this class.
    /// </summary>
    public class IndexFiles
    {

        //*************************************

        public IndexFiles()
        {
        }

        //*************************************

        public static FileProperties Index(string FilePath)
        {
            FileProperties oFileProperties = new FileProperties();
            IPropWrap PropFilter = new PropWrapClass();

            // Loads the properties of FilePath into this wrapper instance; the Size and
            // GetPropertyArray calls below are made on the same instance.
            PropFilter.GetProperties(FilePath);

            int iSize = PropFilter.Size();

            object Sets;
            object ID;
            object Friendly;
            object Column;
            object TypeString;
            object Data;
            object IncludeInDoc;
            object SearchSort;
            object IndexField;
            object Length;
            object Type;


            // The out arguments are not in declaration order: Length comes before IncludeInDoc,
            // and Type before Data. Each array is read only through a cast to Array inside the
            // loop.
            PropFilter.GetPropertyArray(out Sets, out ID, out Friendly, out Column, out TypeString, out Length, out IncludeInDoc, out SearchSort, out IndexField, out Type, out Data);

            // iSize bounds every index. If any array is shorter than iSize, GetValue throws, the
            // catch drops that property, and the loop goes on.
            for (int i = 0; i < iSize; i++)
            {

                FileProperty oFileProperty = new FileProperty();
                try
                {
                    oFileProperty.ColumnName = (string)((Array)Column).GetValue(i);

                    // This unboxing succeeds only if the element is a boxed uint; any other boxed
                    // type throws InvalidCastException and the property is skipped.
                    uint vType = (uint)((Array)Type).GetValue(i);


                    // Each case writes exactly one Value field of Data, picked by the type code
                    // named in the case comment. For example, a code of 3 writes ValueI4 and 22
                    // writes ValueINT, though both convert with Convert.ToInt32.
                    switch (vType)
                    {

                        case 16: //i1
                            oFileProperty.Data.ValueI1 = Convert.ToSByte(((Array)Data).GetValue(i));
                            break;
                        case 17://ui1
                            oFileProperty.Data.ValueUI1 = Convert.ToByte(((Array)Data).GetValue(i));
                            break;
                        case 2://i2
                            oFileProperty.Data.ValueI2 = Convert.ToInt16(((Array)Data).GetValue(i));
                            break;
                        case 18://ui2
                            oFileProperty.Data.ValueUI2 = Convert.ToUInt16(((Array)Data).GetValue(i));
                            break;
                        case 3://i4
                            oFileProperty.Data.ValueI4 = Convert.ToInt32(((Array)Data).GetValue(i));
                            break;
                        case 22://INT
                            oFileProperty.Data.ValueINT = Convert.ToInt32(((Array)Data).GetValue(i));
                            break;
                        case 19://ui4
                            oFileProperty.Data.ValueUI4 = Convert.ToUInt32(((Array)Data).GetValue(i));
                            break;
                        case 20://i8
                            oFileProperty.Data.ValueI8 = Convert.ToInt64(((Array)Data).GetValue(i));
                            break;
                        case 21://ui8
                            oFileProperty.Data.ValueUI8 = Convert.ToUInt64(((Array)Data).GetValue(i));
                            break;
                        case 4://r4
                            oFileProperty.Data.ValueR4 = Convert.ToSingle(((Array)Data).GetValue(i));
                            break;
                        case 5://r8

                            oFileProperty.Data.ValueR8 = Convert.ToDouble(((Array)Data).GetValue(i));
                            break;
                        case 8://BSTR
                            oFileProperty.Data.ValueBSTR = Convert.ToString(((Array)Data).GetValue(i));
                            break;
                        case 11://BOOL
                            oFileProperty.Data.ValueBOOL = Convert.ToBoolean(((Array)Data).GetValue(i));
                            break;
                        case 64://FILETIME
                            // Expects a boxed double holding an OLE Automation date, where the
                            // fraction is the time of day; a value of another boxed type throws
                            // and the property is skipped.
                            double toConvert = (double)((Array)Data).GetValue(i);
                            oFileProperty.Data.ValueFILETIME = DateTime.FromOADate(toConvert);
                            break;
                        case 30://LPSTR
                            oFileProperty.Data.ValueLPSTR = Convert.ToString(((Array)Data).GetValue(i));
                            break;
                        case 31:// LPWSTR
                            oFileProperty.Data.ValueLPWSTR = Convert.ToString(((Array)Data).GetValue(i));
                            break;
                        case 72://CLSID
                            oFileProperty.Data.ValueCLSID = Convert.ToString(((Array)Data).GetValue(i));
                            break;
                        case 71:// CF

                            // Unlike the Convert cases, this is a direct cast, so the element must
                            // already be a byte array. The same holds for the two BLOB cases
                            // below.
                            oFileProperty.Data.ValueCF = (byte[])((Array)Data).GetValue(i);
                            break;
                        case 65:// BLOB

                            oFileProperty.Data.ValueBLOB = (byte[])((Array)Data).GetValue(i);

                            break;
                        case 70:// BLOB_OBJECT

                            oFileProperty.Data.ValueBLOBOBJECT = (byte[])((Array)Data).GetValue(i);
                            break;
                        case 6://       /* cy  */

                            // Currency values are stored in ValueR8 as a double, the same field
                            // the r8 case fills.
                            oFileProperty.Data.ValueR8 = Convert.ToDouble(((Array)Data).GetValue(i));
                            break;

                        default:
                            // Inside the switch, continue moves to the next loop index, so a
                            // property with an unlisted type code is never added.
                            continue;
                    }

                    // These descriptive fields are set only after the value converts. Any failing
                    // cast here also drops the whole property.
                    oFileProperty.FriendlyName = (string)((Array)Friendly).GetValue(i);
                    oFileProperty.IncludeInDoc = (bool)((Array)IncludeInDoc).GetValue(i);
                    oFileProperty.IndexField = (bool)((Array)IndexField).GetValue(i);
                    oFileProperty.PropertyID = (string)((Array)ID).GetValue(i);
                    oFileProperty.PropertySetID = (string)((Array)Sets).GetValue(i);
                    oFileProperty.SearchSort = (bool)((Array)SearchSort).GetValue(i);
                    // The element must be a boxed uint; it is widened to long for DataLength.
                    oFileProperty.DataLength = (long)(uint)((Array)Length).GetValue(i);
                    oFileProperty.DataType = (string)((Array)TypeString).GetValue(i);

                }
                catch (Exception)
                {
                    // Any exception for this index discards the partly filled FileProperty.
                    continue;
                }
                oFileProperties.Add(oFileProperty);
            }


            // Holds only the properties that converted fully. It is empty if Size returns zero or
            // if every index was skipped.
            return oFileProperties;
        }


    }



    /// <summary>
    /// Holds private fields for one property: set id, id, value and its variant type, names, data
    /// type and length, and three flags. It declares no members that read or write them.
    /// </summary>
    internal struct PropData
    {

        private string m_PropertySetID;
        private string m_PropertyID;
        private object mData;
        private PropVariantTypes vType;

        private string m_FriendlyName;
        private string m_ColumnName;
        private string m_DataType;
        private long m_DataLength;

        private bool m_IncludeInDoc;
        private bool m_SearchSort;
        private bool m_IndexField;



    }
}
