/*
 * Holds the string keys for design-service options, so every caller uses the same spelling for
 * each key.
 */
namespace Connectivity.Document.Util
{
    public static class DesignServiceKnowledgeOptions
    {
        public const string UniqueFileNameRequired = "Unique File Name Required";
        public const string EnableDwfAttachment = "Enable DWF Attachment";
        public const string DwfPublishFolderLocation = "DWF Publish Folder Location";
        public const string DwfPublishPreserveFolderHierarchy = "DWF Publish Preserve Folder Hierarchy";
        /// <summary>
        /// From here on, the keys use a DesignService. prefix, while the keys above and the purge
        /// keys below are plain phrases with spaces, so each key must be matched exactly as
        /// written.
        /// </summary>
        public const string RequiredWorkingFolderLocation = "DesignService.RequiredWorkingFolderLocation";
        public const string EnforceWorkingFolder = "DesignService.EnforceWorkingFolder";
        public const string TrackStatus = "DesignService.TrackStatus";
        public const string PurgeKeepCount = "Purge Keep Count";
        public const string PurgeMinimumAge = "Purge Minimum Age";
        public const string PurgeComment = "Purge Comment";
        public const string FilterConfig = "DesignService.FilterConfig";
        public const string FilterConfigDate = "DesignService.FilterConfigDate";
    }
}
