using NorleZa.JALRANIXHelpers;
using ConsumerHelpers.Config;
using ConsumerHelpers.Models;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Utils;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace FabCloudAccess.Helpers
{
    #region "Service Contract Classes"
    /// <summary>
    /// Contract/Service entitlement classes.
    /// </summary>

    public class CloudContracts
    {
        /// <summary>
        /// List of service contracts
        /// </summary>      
        [JsonProperty]
        public List<ServiceContract> ServiceContracts { get; set; }

    }

    /// <summary>
    /// Contract comes back as an array of arrays which contain related service entitlements
    /// </summary>
    public class ServiceContract
    {
        /// <summary>
        /// Contract Number
        /// </summary>
        [JsonProperty]
        public string ContractNumber { get; set; }
        /// <summary>
        /// Contract Type
        /// </summary>
        [JsonProperty]
        public string SubscriptionType { get; set; }
        /// <summary>
        /// List of entitlements
        /// </summary>
        [JsonProperty]
        public List<ServiceEntitlement> ServiceEntitlements { get; set; }
    }

    /// <summary>
    /// Entitlements object. relates to Contracts
    /// </summary>
    /// 
    public class ServiceEntitlement
    {

        /// <summary>
        /// name of Entitlement
        /// </summary>
        /// 
        [JsonProperty]
        public string Name { get; set; }
        /// <summary>
        /// ServiceName of Entitlement
        /// </summary>
        /// 
        [JsonProperty]
        public string ServiceName { get; set; }
        /// <summary>
        /// display name of Entitlement
        /// </summary>
        [JsonProperty]
        public string DisplayName { get; set; }
        /// <summary>
        /// List of serviceMetaData enties 
        /// eg: 
        /// RemoteServerURL : address of the remote server
        /// DefaultJobTemplate : Default Job Template
        ///  JobTemplateData : default.zip
        /// </summary>
        /// 
        [JsonProperty]
        public List<ServiceMetaData> ServiceMetaDataList { get; set; }

    }

    /// <summary>
    /// Name/value pairs attached to a service entitlement.
    /// </summary>
    public class ServiceMetaData
    {

        /// <summary>
        /// name of service metadata
        /// </summary>
        [JsonProperty]
        public string Name { get; set; }
        /// <summary>
        /// value of metadata
        /// </summary>
        [JsonProperty]
        public string Value { get; set; }

    }

    #endregion

    #region "Service authorisation for serialnumber/plc combo classes"
    /// <summary>
    ///Cloud Service Authorisation
    /// </summary>
    /// 
    public class CloudAuth
    {
        /// <summary>
        /// List of service auth entries 
        /// </summary>
        [JsonProperty]
        public List<ServiceAuth> Services { get; set; }

    }
    /// <summary>
    ///Service Authorisation name/value pair.
    /// </summary>
    /// 
    public class ServiceAuth
    {
        /// <summary>
        /// Service name
        /// </summary>
        [JsonProperty]
        public string Name { get; set; }
        /// <summary>
        ///Is Authorised for service
        /// </summary>
        /// 
        [JsonProperty]
        public Boolean Authorized { get; set; }

    }
    #endregion

    #region "User Entitlements classes"
    /// <summary>
    ///User Cloud Services Entitlements.
    /// </summary>
    /// 
    public class UserEntitlementResult
    {
        /// <summary>
        /// List of user entitlements 
        /// </summary>
        [JsonProperty]
        public Entitlements Result { get; set; }
    }

    /// <summary>
    ///User Cloud EntitlementS.
    /// </summary>
    /// 
    public class Entitlements
    {
        /// <summary>
        /// List of user entitlements 
        /// </summary>
        [JsonProperty]
        public List<Entitlement> EntitlementList { get; set; }

    }
    /// <summary>
    ///User Cloud Service Entitlements Single Instance.
    /// </summary>
    /// 
    public class Entitlement
    {

        /// <summary>
        ///Service 
        /// </summary>
        /// 
        [JsonProperty]
        public string Service { get; set; }
        /// <summary>
        ///Name 
        /// </summary>
        /// 
        [JsonProperty]
        public string Name { get; set; }
        /// <summary>
        ///Type 
        /// </summary>
        /// 
        [JsonProperty]
        public string Type { get; set; }
        /// <summary>
        /// UserType
        /// </summary>
        /// 
        [JsonProperty]
        public string UserType { get; set; }

    }
    #endregion


    // Parent window wrapper
    public class ParentWrapper : IWin32Window
    {
        /// <summary>
        /// Holds the raw host window handle, which is never owned or released by this class.
        /// </summary>
        IntPtr mHWND;
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="parent"></param>
        public ParentWrapper(long parent)
        {
            // Casting a long to IntPtr throws OverflowException in a 32-bit process if the value
            // does not fit in 32 bits.
            mHWND = (IntPtr)parent;
        }

        /// <summary>
        /// HWND implementation of IWin32Window Interface (http://msdn.microsoft.com/en-us/library/system.windows.forms.iwin32window.aspx )
        /// </summary>
        public IntPtr Handle
        {
            get { return mHWND; }
        }
    };
}
