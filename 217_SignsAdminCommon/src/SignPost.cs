/*
 * Models the support post of a sign assembly: installation, mounting, state, sign type and option
 * selections, pay item fields and the cell block name, with each setter raising PropertyChanged
 * for bound views. Setting Option looks up the settings' post definitions with all five selections
 * and sets BlockName from the first match or clears it, so the other four must be set before
 * Option. Copy duplicates the values without notifications or a new lookup.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Linq;

namespace SignsAdminCommon
{
    public class SignPost : INotifyPropertyChanged
    {
        private AppLogger applgr { get; set; }
        private ApplicationSettings m_appSettings { get; set; }
        private Bentley.Interop.MicroStationDGN.Range3d blockExtents;
        public Bentley.Interop.MicroStationDGN.Range3d BlockExtents
        {
            get { return blockExtents; }
            set { blockExtents = value; }
        }

        /// <summary>
        /// Installation and mounting start at Ground Mount and Single or Multi-Post and are two of
        /// the five keys the Option setter matches.
        /// </summary>
        private string installation = "Ground Mount";
        public string Installation
        {
            get { return installation; }
            set
            {
                installation = value;
                NotifyPropertyChanged("Installation");
            }
        }

        private string mounting = "Single or Multi-Post";
        public string Mounting
        {
            get { return mounting; }
            set
            {
                mounting = value;
                NotifyPropertyChanged("Mounting");
            }
        }

        private string state = String.Empty;
        public string State
        {
            get { return state; }
            set
            {
                state = value;
                NotifyPropertyChanged("State");
            }
        }


        private string signType = String.Empty;
        public string SignType
        {
            get { return signType; }
            set 
            { 
                signType = value;
                NotifyPropertyChanged("SignType");
            }
        }

        private string option = String.Empty;
        public string Option
        {
            get { return option; }
            set
            {
                try
                {
                    option = value;
                    PostDef match = null;
                    // A definition matches only when Installation, Mounting, State, SignType and
                    // the new Option all agree; the first matching entry supplies the block name.
                    if (m_appSettings.postDefs.Any(a => a.Installation == Installation && a.Mounting == Mounting && a.State == State && a.SignType == SignType && a.Option == Option))
                    {
                        match = m_appSettings.postDefs.First(a => a.Installation == Installation && a.Mounting == Mounting && a.State == State && a.SignType == SignType && a.Option == Option);
                    }
                    if(match != null)
                    {
                        // Assigned through the property, so BlockName is announced before Option;
                        // with no match it becomes empty.
                        BlockName = match.BlockName;
                    }
                    else
                    {
                        BlockName = String.Empty;
                    }
                    NotifyPropertyChanged("Option");
                }
                catch (Exception ex)
                {
                    // A failure is logged and swallowed, leaving the new option stored even if the
                    // block name was not updated.
                    Loggers.Log("SignPost - Option: " + ex.Message );
                }
            }
        }

        private string payItem = String.Empty;
        public string PayItem
        {
            get { return payItem; }
            set
            {
                payItem = value;
                NotifyPropertyChanged("PayItem");
            }
        }

        private string payName = String.Empty;
        public string PayName
        {
            get { return payName; }
            set 
            { 
                payName = value;
                NotifyPropertyChanged("PayName");
            }
        }

        private string assemblyName = String.Empty;
        public string AssemblyName
        {
            get { return assemblyName; }
            set
            {
                assemblyName = value;
                NotifyPropertyChanged("AssemblyName");
            }
        }
        
        private string blockName = String.Empty;
        public string BlockName
        {
            get { return blockName; }
            set
            {
                blockName = value;
                NotifyPropertyChanged("BlockName");
            }
        }

        /// <summary>
        /// Keeps the settings Option reads and sets the shared static logger in Loggers, so each
        /// new post, including each copy, replaces the logger held there.
        /// </summary>
        public SignPost(AppLogger _applgr, ApplicationSettings _as)
        {
            m_appSettings = _as;
            applgr = _applgr;
            Loggers.applgr = _applgr;
        }
        /// <summary>
        /// Copies backing fields through an object initializer onto a post sharing the same logger
        /// and settings, so no PropertyChanged fires and the stored block name is kept instead of
        /// looked up again; an error is logged and gives null.
        /// </summary>
        internal SignPost Copy()
        {
            try
            {
                return new SignPost(applgr, m_appSettings)
                {
                    installation = this.installation,
                    mounting = this.mounting,
                    state = this.state,
                    signType = this.signType,
                    option = this.option,
                    payItem = this.payItem,
                    payName = this.payName,
                    assemblyName = this.assemblyName,
                    blockName = this.blockName
                };

            }
            catch(Exception ex)
            {
                Loggers.Log("SignPost - Copy: " + ex.Message);
            }
            return null;
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged only when a handler is attached; the setters pass their property
        /// names explicitly.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] String propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
