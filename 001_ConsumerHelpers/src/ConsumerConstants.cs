/*
 * Holds the shared string and default constants for the storage client. They cover the query
 * parameter names for paging, sorting, filtering and format, and the x-ads header and attribute
 * names used to read item metadata. They also cover share values and special identifiers such as
 * @me and @root. StorageItem reads response headers through the X_ADS_NAME, X_ADS_ID,
 * X_ADS_PARENTID, X_ADS_OWNERID and X_ADS_META_PREFIX names.
 */
namespace ConsumerHelpers
{
    public class ConsumerConstants
    {
        public const string FORMAT_PARAM = "format";
        public const string START_INDEX_PARAM = "startIndex";
        public const string COUNT_PARAM = "count";
        public const string SORT_BY_PARAM = "sortBy";
        public const string SORT_ORDER_PARAM = "sortOrder";
        public const string FILTER_PARAM = "filter";
        public const string SORT_ORDER_ASCENDING = "asc";
        public const string SORT_ORDER_DESCENDING = "desc";

        /// <summary>
        /// Same value as SORT_ORDER_DESCENDING; together with DEFAULT_SORT_BY, default listings are
        /// ordered by modified time, newest first.
        /// </summary>
        public const string DEFAULT_SORT_ORDER = "desc";
        /// <summary>
        /// Refers to X_ADS_MODIFIEDTIME declared further down; a const initialiser may use a
        /// constant declared later in the class.
        /// </summary>
        public const string DEFAULT_SORT_BY = X_ADS_MODIFIEDTIME;
        /// <summary>
        /// Page size used when no count parameter is supplied.
        /// </summary>
        public const int DEFAULT_PAGE_SIZE = 50;
        public const Ownership DEFAULT_OWNERSHIP = Ownership.All;
        public static readonly ResponseFormat DEFAULT_RESPONSE_FORMAT = ResponseFormat.Json;
        public const DisplayMode DEFAULT_DISPLAY_MODE = DisplayMode.List;

        public const string X_ADS_ID = "x-ads-id";
        public const string X_ADS_NAME = "x-ads-name";
        public const string X_ADS_PARENTID = "x-ads-parentid";
        public const string X_ADS_OWNERID = "x-ads-ownerid";
        public const string X_ADS_OWNERNAME = "x-ads-ownername";
        public const string X_ADS_ITEM_TYPE = "x-ads-item-type";
        public const string X_ADS_SERVICEID = "x-ads-service-id";
        /// <summary>
        /// Prefix matched with StartsWith by StorageItem's header constructor; any header beginning
        /// with it is copied into Attributes under its full name.
        /// </summary>
        public const string X_ADS_META_PREFIX = "x-ads-meta";
        public const string X_ADS_MODIFIEDTIME = "x-ads-modifiedtime";
        public const string X_ADS_HASH = "x-ads-hash";
        public const string X_ADS_ACL_ALLOW = "x-ads-acl-allow";
        public const string X_ADS_FILESIZE = "x-ads-filesize";
        public const string X_ADS_MIMETYPE = "x-ads-mimetype";
        public const string X_ADS_FILEEXTENSION = "x-ads-file-extension";
        public const string X_ADS_CATEGORIES = "x-ads-categories";
        public const string X_ADS_LINKS = "x-ads-links";

        //Category Attributes
        public const string X_ADS_PARENTCATEGORYID = "x-ads-parent-categoryid";
        public const string X_ADS_PATH = "x-ads-path";
        public const string X_ADS_COUNT = "x-ads-count";
        /// <summary>
        /// Holds the same string as X_ADS_PARENTCATEGORYID, so either name produces
        /// x-ads-parent-categoryid.
        /// </summary>
        public const string X_ADS_PARENT_CATEGORYID = "x-ads-parent-categoryid";

        public const string X_ADS_SHAREDBY_USER_FIRSTNAME = "x-ads-sharedby-user-firstname";
        public const string X_ADS_SHAREDBY_USER_LASTNAME = "x-ads-sharedby-user-lastname";

        public const string X_ADS_FILE_SHARE_TOKEN = "x-ads-file-share-token";

        public const string X_ADS_ACL_ALLOW_USER_EMAIL = "x-ads-acl-allow-user-email";
        public const string X_ADS_ACL_ALLOW_USERID = "x-ads-acl-allow-user-id";
        public const string X_ADS_ACL_ALLOW_USER_FIRST = "x-ads-acl-allow-user-first";
        public const string X_ADS_ACL_ALLOW_USER_LAST = "x-ads-acl-allow-user-last";
        public const string X_ADS_ACL_ALLOW_USERNAME = "x-ads-acl-allow-user-username";
        public const string X_ADS_ACL_ALLOW_REMOVE_USER_ID_LIST = "x-ads-acl-allow-remove-user-id-list";

        /// <summary>
        /// Both names begin with X_ADS_META_PREFIX, so StorageItem(NameValueCollection) collects
        /// these headers into its Attributes list.
        /// </summary>
        public const string X_ADS_META_ORIG_CREATION_TIME = "x-ads-meta-original-creation-time";
        public const string X_ADS_META_ORIG_MOD_TIME = "x-ads-meta-original-last-mod-time";

        // Share Constants
        public const string SHARE_ALLOW = "public get";
        public const string SHARE_DENY = "private";

        /// <summary>
        /// Placeholder ids that stand for the current user, the root folder, the default service
        /// and any folder, rather than real ids.
        /// </summary>
        public const string ME_USER = "@me";
        public const string ROOT_FOLDER = "@root";
        public const string ROOT_ID = "root";
        public const string DEFAULT_SERVICE = "@default";
        public const string ANY_FOLDER = "@any";
    }
}
