using System.Collections.Generic;

namespace ConsumerHelpers
{
    /// <summary>
    /// The stored item types.
    /// </summary>
    public enum StoredItemType
    {
        /// <summary>
        /// The file
        /// </summary>
        File,

        /// <summary>
        /// The folder
        /// </summary>
        Folder,

        /// <summary>
        /// The category
        /// </summary>
        Category,

        /// <summary>
        /// The shared file
        /// </summary>
        SharedFile,
    }
	
	/// <summary>
	/// The display mode.
	/// </summary>
	public enum DisplayMode 
	{
        /// <summary>
        /// The list
        /// </summary>
		List,

        /// <summary>
        /// The grid
        /// </summary>
		Grid
	}

    /// <summary>
    /// The response formats.
    /// </summary>
	public enum ResponseFormat 
	{
        /// <summary>
        /// The XML
        /// </summary>
		Xml = 0,

        /// <summary>
        /// The json
        /// </summary>
		Json = 1
	}

    /// <summary>
    /// The access levels.
    /// </summary>
	public enum AccessLevel
	{
        /// <summary>
        /// The get
        /// </summary>
		Get = 0,

        /// <summary>
        /// The collaborator
        /// </summary>
		Collaborator = 1,

        /// <summary>
        /// The viewer
        /// </summary>
		Viewer = 2
	}

    /// <summary>
    /// User share statuses
    /// </summary>
    public enum UserShareStatus
    {
        /// <summary>
        /// Invited
        /// </summary>
        Invited = 0,
        /// <summary>
        /// Accepted
        /// </summary>
        Accepted = 1,
    }

    /// <summary>
    /// The ownership of items.
    /// </summary>
	public enum Ownership
	{
        /// <summary>
        /// ALl
        /// </summary>
		All,

        /// <summary>
        /// Owned by me
        /// </summary>
		OwnedByMe,
		
        /// <summary>
        /// Shared by me
        /// </summary>
        SharedByMe,

        /// <summary>
        /// Shared with me
        /// </summary>
		SharedWithMe
	}
}

namespace ConsumerHelpers.Utils
{
    /// <summary>
    /// The file icon type.
    /// </summary>
	public enum FileIconType
	{
        /// <summary>
        /// Small icon
        /// </summary>
		Small,

        /// <summary>
        /// Medium icon
        /// </summary>
		Medium,

        /// <summary>
        /// Large
        /// </summary>
		Large
	}
}
