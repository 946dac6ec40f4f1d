/*
 * Turns storage metadata into one item model from either a StoredItem element of an XML response
 * or the x-ads headers of an HTTP response. The element path fills the name, ids, modified time
 * and attributes, and for files also the MIME type and size. The header path fills the name, ids
 * and owner, and keeps every x-ads-meta header as an Attribute. Neither constructor sets Tags,
 * Version or IconUrl.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using ConsumerHelpers.Storage.Response.XML;
using Attribute = ConsumerHelpers.Storage.Response.XML.Attribute;

namespace ConsumerHelpers.Storage.Response
{
    public class StorageItem
    {
        /// <summary>
        /// Leaves every property at its default, including Attributes, which stays null.
        /// </summary>
        public StorageItem()
        {

        }
        public StorageItem(StoredItem fileElement, bool IsFolder)
        {
            this.IsFolder = IsFolder;
            Id = fileElement.id;
            Name = fileElement.name;
            Parent = fileElement.parentId;
            Modified = fileElement.modified;
            if (fileElement.Attributes == null)
            {
                Attributes = new List<Attribute>();
            }
            else
            {
                // ToList copies into a new list, so later edits to Attributes leave fileElement
                // unchanged.
                Attributes = fileElement.Attributes.ToList();
            }
            // Folders keep MimeType null and Size 0.
            if (IsFolder)
                return;
            MimeType = fileElement.mimeType;
            
                try
                {
                    // A bad, too large or missing value gives 0 instead of an exception.
                    Size = Convert.ToInt64(fileElement.fileSize);
                }
                catch (FormatException)
                {
                    Size = 0;
                }
                catch (OverflowException)
                {
                    Size = 0;
                }
                catch (NullReferenceException)
                {
                    Size = 0;
                }
        }

        public StorageItem(NameValueCollection headers)
        {            
            // Get returns null for an absent header, so a missing header leaves its property null.
            Name = headers.Get(ConsumerConstants.X_ADS_NAME);
            Id = headers.Get(ConsumerConstants.X_ADS_ID);
            Parent = headers.Get(ConsumerConstants.X_ADS_PARENTID);
            // The owner id header is stored in ModifiedBy.
            ModifiedBy = headers.Get(ConsumerConstants.X_ADS_OWNERID);
            Attributes = new List<Attribute>();
            foreach (var key in headers.Keys)
            {
                // Case-sensitive prefix test, so only lower-case x-ads-meta keys are collected.
                if (key.ToString().StartsWith(ConsumerConstants.X_ADS_META_PREFIX))
                {
                    var attrib = new Attribute();
                    attrib.name = key.ToString();
                    attrib.value = headers.Get(key.ToString());
                    Attributes.Add(attrib);

                }
            }
            
        }

        public string Name { get; set; }
        public long Size { get; set; }
        public DateTime Modified { get; set; }
        public string ModifiedBy { get; set; }
        public List<string> Tags { get; set; }
        public int Version { get; set; }
        public string MimeType { get; set; }
        public string Parent { get; set; }
        public string IconUrl { get; set; }
        public string Id { get; set; }
        public bool IsFolder { get; set; }

        public List<Attribute> Attributes { get; set; }         


    }
}
