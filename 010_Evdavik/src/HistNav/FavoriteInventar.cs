/*
 * Models a favourites tree that is saved with XmlSerializer. Folders hold an ordered list of
 * folders and favourites. A favourite stores only its navigation ID on disk and finds its live
 * target again when Validate runs down the tree with a resolver. Items raise PropertyChanged so
 * tree nodes showing them can refresh their text.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace HistNav
{
    public abstract class FavoriteItem : INotifyPropertyChanged
    {
        public abstract bool IsFolder { get; }
        public abstract string NodeTitle { get; set; }
        public abstract string ImageKey(bool Expanded, bool Selected);
        public abstract string ToolTip { get; }

        public abstract void Validate(INodeResolver ns);

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string item)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(item));
        }
    }
    /// <summary>
    /// A bookmark to one navigation target; the ID is what gets serialized, and the target is
    /// rebuilt from it.
    /// </summary>
    public class Favorite : FavoriteItem
    { 
        INavigateTarget m_target;
        string m_customname;
        string m_id;

        public Favorite(INavigateTarget nt)
        {
            m_target = nt;
            // The ID is captured at creation so it can be saved and resolved later without the
            // target.
            m_id = m_target.NavigationID; 
        }
        /// <summary>
        /// XmlSerializer needs this constructor; the target stays null until Validate runs.
        /// </summary>
        public Favorite() {}
        [XmlIgnore()]
        public INavigateTarget Target
        {
            get { return m_target; }
        }
        public void NavigateTo()
        {
            // A favourite whose target is missing or no longer valid does nothing when chosen.
            if (m_target!=null && m_target.IsValid())
            {
                Evdavik.Services._CentralServices.Navigator(Evdavik.Central.Instance).NavigateTo(this, m_target);
            }
        }
        [XmlAttribute]
        public string ID 
        { 
            get { return m_id; } 
            set { m_id = value; } 
        }
        public override bool IsFolder
        {
	        get{return false;}
        }

        [XmlIgnore()]
        public override string NodeTitle
        {
            // A custom name overrides the target's full name; without one, the target must already
            // be resolved.
            get { if (string.IsNullOrEmpty(m_customname)) { return m_target.FullName; } else { return m_customname; } }
            set { m_customname = value; }
        }
        [XmlAttribute]
        public string CustomName
        {
            get { return m_customname; }
            set { m_customname = value; }
        }
        public override string ImageKey(bool Expanded, bool Selected)
        {
            string key = "Transparent";
            // Falls back to the Transparent key when the target is unresolved or has no image.
            if (!string.IsNullOrEmpty(m_target?.ImageKey)) 
            {   
                key = m_target.ImageKey;
            }
            return key;
        }
        public override string ToolTip
        {
            get { return null; }
        }

        public override void Validate(INodeResolver ns)
        {
            // Replaces the target with whatever the resolver returns for the stored ID.
            m_target = ns.ResolveNode(ID);
        }
    }
    [XmlInclude(typeof(Favorite))]
    public class FavoriteFolder : FavoriteItem
    {
        public static readonly Evdavik.SettingsKey<FavoriteFolder> DefaultSettingsName = (Evdavik.SettingsKey<FavoriteFolder>)"Favourites";

        List<FavoriteItem> m_favourites;
        string m_name;

        public FavoriteFolder()
        {
            m_favourites=new List<FavoriteItem>();
        }
        public FavoriteFolder(string name)
        {
            m_favourites = new List<FavoriteItem>();
            m_name = name;
        }
        /// <summary>
        /// Both item types are listed so the serializer can write and read the mixed list
        /// polymorphically.
        /// </summary>
        [XmlArrayItem(typeof(FavoriteFolder)),XmlArrayItem(typeof(Favorite))]
        public List<FavoriteItem> Favourites 
        { 
            get{return m_favourites;} 
            set{m_favourites=value;} 
        }
        [XmlAttribute]
        public string Name 
        { 
            get{return m_name;}
            // Only this setter raises Name; setting NodeTitle changes the same field without
            // notifying.
            set{m_name=value;OnPropertyChanged("Name");}
        }
        public override bool IsFolder
        {
            get { return true; }
        }

        [XmlIgnore()]
        public override string NodeTitle
        {
            get { return m_name; }
            set { m_name = value; }
        }
        public override string ImageKey(bool Expanded, bool Selected)
        {
            // Folder icons depend only on expansion, not on selection.
            if (!Expanded)
            {
                return "Folder";
            }
            else
            {
                return "FolderOpen";
            }
        }
        public override string ToolTip
        {
            get { return null; }
        }
        public void AddItem(FavoriteItem item)
        {
            m_favourites.Add(item);
        }
        public void Insert(int index, FavoriteItem item)
        {
            m_favourites.Insert(index, item);
        }
        public void RemoveItem(FavoriteItem item)
        {
            m_favourites.Remove(item);
        }
        public void RemoveAt(int index)
        {
            m_favourites.RemoveAt(index);
        }
        public int IndexOf(FavoriteItem item)
        {
            return m_favourites.IndexOf(item);
        }

        public override void Validate(INodeResolver ns)
        {
            // Recurses through nested folders, so one call on the root resolves every favourite.
            foreach (FavoriteItem item in m_favourites)
            {
                item.Validate(ns);
            }
        }
    }
}
