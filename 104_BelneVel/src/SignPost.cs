/*
 * A bindable sign post model that raises PropertyChanged. Setting Option resolves BlockName from
 * the post definitions, which are held in the static PostDefCache or reloaded on each change. Set
 * Installation, Mounting, State and SignType before Option so the match sees them. PayItems holds
 * extra pay items that PayItemSelectionEvents adds and removes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace SignsCommon
{
    public class SignPost : INotifyPropertyChanged
    {
        private Extents3d blockExtents;

        /// <summary>
        /// BlockExtents changes raise no event.
        /// </summary>
        public Extents3d BlockExtents
        {
            get { return blockExtents; }
            set => blockExtents = value;
        }

        /// <summary>
        /// Private backing for PI; the setter notifies on every assignment.
        /// </summary>
        Common.PayItem pi { get; set; }
        public Common.PayItem PI
        {
            get
            {
                return pi;
            }
            set
            {
                pi = value;
                NotifyPropertyChanged();
            }
        }
        /// <summary>
        /// Copies only the listed fields. PI, Units and PayItems are not copied, so the copy starts
        /// with its own empty pay item list.
        /// </summary>
        internal SignPost Copy()
        {
            try
            {
                SignPost copy = new SignPost();
                // Copying backing fields bypasses the setters: no events fire, the Option lookup
                // does not run, and blockName is carried over directly.
                copy.blockExtents = blockExtents;
                copy.installation = installation;
                copy.mounting = mounting;
                copy.state = state;
                copy.signType = signType;
                copy.option = option;
                copy.payItem = payItem;
                copy.payName = payName;
                copy.assemblyName = assemblyName;
                copy.blockName = blockName;
                return copy;
            }
            catch (Exception e)
            {
                Console.WriteLine("SignPost - Copy: " + e.Message);
            }
            // Callers get null when copying fails.
            return null;
        }
        /// <summary>
        /// These defaults take part in Option's match unless they are changed first.
        /// </summary>
        string installation = "Ground Mount";
        public string Installation
        {
            get
            {
                return installation;
            }
            set
            {
                installation = value;
                NotifyPropertyChanged();
            }
        }
        string mounting = "Single or Multi-Post";
        public string Mounting
        {
            get
            {
                return mounting;
            }
            set
            {
                mounting = value;
                NotifyPropertyChanged();
            }
        }
        string state = string.Empty;
        public string State
        {
            get
            {
                return state;
            }
            set
            {
                state = value;
                NotifyPropertyChanged();
            }
        }
        string signType = string.Empty;
        public string SignType
        {
            get
            {
                return signType;
            }
            set
            {
                signType = value;
                NotifyPropertyChanged();
            }
        }
        string option = string.Empty;
        public string Option
        {
            get
            {
                return option;
            }
            set
            {
                try
                {
                    // Stored first so that the Option getter in the match returns the new value.
                    option = value;
                    PostDef pd = null;
                    List<PostDef> postdefs;
                    // When usage is signified, the definitions are loaded once into
                    // PostDefCache.Value and reused; otherwise they are read from
                    // PeltelinSignsXmlPosts on every Option change.
                    if (PostDefCache.IsUsageSignified)
                    {
                        //fetch cached list, loading it if not done
                        if (PostDefCache.Value == null)
                        {
                            var xmlPosts = new PeltelinSignsXmlPosts();
                            PostDefCache.Value = xmlPosts.GetPostDefs();
                        }
                        postdefs = PostDefCache.Value;
                    }
                    else 
                    {
                        //fresh fetch each time
                        var xmlPosts = new PeltelinSignsXmlPosts();
                        postdefs = xmlPosts.GetPostDefs();
                    }
                    // The match uses exact, case-sensitive equality on all five values, and the
                    // first match wins. A null list throws here, so the catch logs it and
                    // BlockName is unchanged.
                    if (postdefs.Any(a => a.Installation == Installation && a.Mounting == Mounting && a.State == this.State && a.SignType == SignType && a.Option == Option))
                    {
                        pd = postdefs.First(a => a.Installation == Installation && a.Mounting == Mounting && a.State == this.State && a.SignType == SignType && a.Option == Option);
                    }
                    // Setting BlockName raises its own event before Option's.
                    if (pd != null)
                        BlockName = pd.BlockName;
                    else
                        BlockName = string.Empty;

                    NotifyPropertyChanged();
                }
                catch (Exception e)
                {
                    // Errors go to the console; option keeps the new value even when the lookup
                    // fails.
                    Console.WriteLine("SignPost - Option: " + e.Message);
                }
            }
        }

        /// <summary>
        /// ObservableCollection raises CollectionChanged for each add or remove made through
        /// PayItemSelectionEvents.
        /// </summary>
        public ObservableCollection<PayItemEntry> PayItems { get; set; } = new ObservableCollection<PayItemEntry>();

        string payItem = string.Empty;
        public string PayItem
        {
            get
            {
                return payItem;
            }
            set
            {
                payItem = value;
                NotifyPropertyChanged();
            }
        }
        string payName = string.Empty;
        public string PayName
        {
            get
            {
                return payName;
            }
            set
            {
                payName = value;
                NotifyPropertyChanged();
            }
        }
        string units = string.Empty;
        public string Units
        {
            get { return units; }
            set
            {
                units = value;
                NotifyPropertyChanged();
            }
        }
        string assemblyName = string.Empty;
        public string AssemblyName
        {
            get
            {
                return assemblyName;
            }
            set
            {
                assemblyName = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Internal, so code in the same assembly can change the block name without raising
        /// BlockName.
        /// </summary>
        internal string blockName = string.Empty;
        public string BlockName
        {
            get
            {
                return blockName;
            }
            set
            {
                blockName = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Static, so every SignPost shares one cached definition list for the whole process.
        /// </summary>
        public static readonly SignifiedUsageCache<List<PostDef>> PostDefCache = new SignifiedUsageCache<List<PostDef>>(null, true);

        public SignPost()
        {
        }
        public SignPost(string s)
        {
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// CallerMemberName supplies the setter's property name, so callers pass no argument.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
