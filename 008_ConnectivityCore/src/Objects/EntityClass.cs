/*
 * Entity class identifiers backed by long, where several later names are aliases that reuse an
 * earlier number rather than adding a new one.
 */
namespace Connectivity.Core.Objects
{
    public enum EntityClass : long
    {
        Folder = 5,
        FolderFileLink = 6,
        FolderFolderLink = 7,
        FileMaster = 9,
        FileIteration = 10,
        ItemIteration = 14,
        ForumMessage = 32,
        ChangeOrder = 33,
        ChangeOrderItemLink = 35,
        ItemRefDesIteration = 48,
        BOMComponent = 55,
        ValueSet = 58,
        /// <summary>
        /// File, FileVersion and IteratedItem all equal FileIteration, 10, so they compare equal
        /// and ToString on 10 may print any of these names.
        /// </summary>
        File = FileIteration,
        FileVersion = FileIteration,
        SingleFile = 3,
        Display = 4,
        BomRow = 8,
        Component = BOMComponent,
        FolderItemCollection = Folder,
        FolderCollection = FolderFileLink,
        FolderFolderCollection = FolderFolderLink,
        MasterItem = FileMaster,
        IteratedItem = FileIteration,
    }
}
