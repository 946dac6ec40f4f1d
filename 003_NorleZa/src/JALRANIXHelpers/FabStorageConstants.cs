using System.Collections.Generic;


namespace NorleZa.JALRANIXHelpers
{
#region CLOUD STORAGE CONSTANTS

    /// <summary>
    /// Constants related to Fabrication Storage API
    /// </summary>
    public class FabStorageConstants
    {

        /// <summary>
        /// Directory within cloud storage where projects will be stored
        /// </summary>
        public const string CLOUD_PROJECTS_DIRECTORY = "Projects";

        /// <summary>
        /// Directory for the nesting queue
        /// </summary>
        public const string CLOUD_NESTING_QUEUE_DIRECTORY = "Nesting Queue";

        /// <summary>
        /// Directory for Completed Nesting Queue outputs
        /// </summary>
        public const string CLOUD_NESTING_COMPLETE_DIRECTORY = "Nesting Complete";

    }

    #endregion
}
