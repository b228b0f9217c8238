/*
 * Models catalogue databases: REXDatabase carries a name, path, region list and selection flag,
 * plus links back to its list and catalogue. REXDatabases is a list whose own Add and AddRange set
 * those links on each item as it is added. Lookups filter by region name, by name ignoring case,
 * and by selection. The "One" variants return the first match or null, and the parameterless
 * region lookups use the region selected in catalogue.Catalogues.Settings, returning null when
 * there are no settings.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.REX.Framework
{
    public class REXDatabase
    {
        /// <summary>
        /// Both links are set only by REXDatabases.Add or AddRange; a database built on its own has
        /// null here.
        /// </summary>
        internal REXDatabases databases;
        internal REXCatalogue catalogue;

        private bool selected;
        private string name;
        private string fullName;
        private string description;
        private string fullPath;
        private List<string> regions;
        private REXDatabase related;
        private bool isUser;

        public REXDatabase()
        {
        }

        /// <summary>
        /// Copies every value except IsUser, Tag and the two back-links. Regions gets a new list,
        /// but Related still points at the same database object.
        /// </summary>
        public REXDatabase(REXDatabase database)
        {
            FullName = database.FullName;
            FullPath = database.FullPath;
            Name = database.Name;
            Related = database.Related;
            Selected = database.Selected;
            if (database.Regions != null)
            {
                Regions = new List<string>(database.Regions);
            }
            Description = database.Description;
        }

        /// <summary>
        ///     Name of Database - it should be unique - key 
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public string FullName
        {
            get { return fullName; }
            set { fullName = value; }
        }

        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        public string FullPath
        {
            get { return fullPath; }
            set { fullPath = value; }
        }

        public bool IsUser
        {
            get { return isUser; }
            set { isUser = value; }
        }

        /// <summary>
        ///     Regions Names in Database - it should be unique -
        ///     if database applies to all regions '*' is inside list       
        /// </summary>
        public List<string> Regions
        {
            get { return regions; }
            set { regions = value; }
        }

        //
        // Related database
        //
        public REXDatabase Related
        {
            get { return related; }
            set { related = value; }
        }

        public bool Selected
        {
            get { return selected; }
            set { selected = value; }
        }

        public REXDatabases Databases
        {
            get { return databases; }
        }

        public REXCatalogue Catalogue
        {
            get { return catalogue; }
        }

        public bool Tag { get; set; }
    }

    /// <summary>
    ///     Database 
    /// </summary>
    public class REXDatabases : List<REXDatabase>
    {
        internal REXCatalogue catalogue;

        /// <summary>
        /// Hides List.Add with new, so adding through a List&lt;REXDatabase&gt; reference skips
        /// this and leaves the item's links unset. The catalogue stored is the one the list has at
        /// the moment the item is added.
        /// </summary>
        public new void Add(REXDatabase item)
        {
            base.Add(item);
            item.databases = this;
            item.catalogue = Catalogue;
        }

        /// <summary>
        /// Adds the items first, then gives each of them the links to this list and its catalogue.
        /// </summary>
        public new void AddRange(IEnumerable<REXDatabase> collection)
        {
            base.AddRange(collection);
            foreach (REXDatabase database in collection)
            {
                database.databases = this;
                database.catalogue = Catalogue;
            }
        }

        /// <summary>
        /// Lookup by name, ignoring case; returns the first match, or null when there is none.
        /// </summary>
        public REXDatabase this[string Name]
        {
            get { return GetByNameOne(Name); }
        }

        public REXDatabase GetByRegionOne(REXRegional Regional)
        {
            return GetByRegionOne(Regional.Name);
        }

        public REXDatabase GetByRegionOne(string RegionName)
        {
            List<REXDatabase> list = GetByRegion(RegionName);
            if (list != null && list.Count > 0)
            {
                return list[0];
            }
            return null;
        }

        public REXDatabase GetByRegionOne()
        {
            // Needs catalogue to be set, because reaching Settings goes through it.
            if (catalogue.Catalogues.Settings != null)
            {
                return GetByRegionOne(catalogue.Catalogues.Settings.Selected);
            }
            return null;
        }

        public List<REXDatabase> GetByRegion(REXRegional Regional)
        {
            return GetByRegion(Regional.Name);
        }

        /// <summary>
        /// Requires an exact entry; a database whose Regions is just "*" is not returned for "PL",
        /// for example. Databases with null Regions are skipped.
        /// </summary>
        public List<REXDatabase> GetByRegion(string RegionName)
        {
            List<REXDatabase> list =
                this.Where(db => db.Regions != null && db.Regions.Contains(RegionName)).ToList();
            return list;
        }

        public List<REXDatabase> GetByRegion()
        {
            if (catalogue.Catalogues.Settings != null)
            {
                return GetByRegion(catalogue.Catalogues.Settings.Selected);
            }
            return null;
        }

        public REXDatabase GetByNameOne(string Name)
        {
            List<REXDatabase> list = GetByName(Name);
            if (list != null && list.Count > 0)
            {
                return list[0];
            }
            return null;
        }

        public List<REXDatabase> GetByName(string Name)
        {
            // Both sides are lower-cased, so "Steel" finds "STEEL"; a null argument or a database
            // with a null Name throws.
            Name = Name.ToLower();
            return this.Where(db => db.Name.ToLower() == Name).ToList();
        }

        /// <summary>
        /// Returns a new list, so callers can change it without affecting this collection.
        /// </summary>
        public List<REXDatabase> GetSelected()
        {
            return this.Where(db => db.Selected).ToList();
        }

        public REXDatabase GetSelectedByRegionOne(REXRegional Regional)
        {
            return GetSelectedByRegionOne(Regional.Name);
        }

        public REXDatabase GetSelectedByRegionOne(string RegionName)
        {
            List<REXDatabase> list = GetSelectedByRegion(RegionName);
            if (list != null && list.Count > 0)
            {
                return list[0];
            }
            return null;
        }

        public REXDatabase GetSelectedByRegionOne()
        {
            if (catalogue.Catalogues.Settings != null)
            {
                return GetSelectedByRegionOne(catalogue.Catalogues.Settings.Selected);
            }
            return null;
        }

        public List<REXDatabase> GetSelectedByRegion(REXRegional Regional)
        {
            return GetSelectedByRegion(Regional.Name);
        }

        /// <summary>
        /// Same region rule as GetByRegion, with the Selected flag required as well.
        /// </summary>
        public List<REXDatabase> GetSelectedByRegion(string RegionName)
        {
            return
                this.Where(
                    db =>
                        db.Selected == true && db.Regions != null && db.Regions.Contains(RegionName)).ToList();
        }

        public List<REXDatabase> GetSelectedByRegion()
        {
            if (catalogue.Catalogues.Settings != null)
            {
                return GetSelectedByRegion(catalogue.Catalogues.Settings.Selected);
            }
            return null;
        }

        public REXCatalogue Catalogue
        {
            get { return catalogue; }
        }
    }
}
