/*
 * Builds the key/value rows shown by the About views. The first row pairs the assembly title with
 * its file version and last write time. The assembly is the entry assembly or one passed in, and
 * the derived strings are computed on first read and cached in their backing fields. Callers then
 * append rows through the public Add methods. Each of those raises a change notification for
 * InfoData, because a List reports no changes of its own. A row whose key and value are both null
 * acts as a separator.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using Caliburn.Micro;
using CynoDor.Extensions;
using CynoDor.Shared.Tools;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.Tools;

namespace CynoDor.SharedUI.Windows.About.ViewModels
{
    public class AboutViewModel : Screen
    {
        private Assembly _assembly;
        private string _assemblyFileName;
        private string _assemblyDate;
        private string _assemblyVersion;
        private string _version;
        private List<InfoItem> _infoData;

        /// <summary>
        /// Any exception while reading the entry assembly is written to the console and swallowed,
        /// so the view model can come up with fewer rows or none.
        /// </summary>
        public AboutViewModel()
        {
            try
            {
                Assembly = System.Reflection.Assembly.GetEntryAssembly();
                RefreshAssemblyInfo();
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
        }

        /// <summary>
        /// Unlike the parameterless constructor, a failure here is logged and then rethrown to the
        /// caller.
        /// </summary>
        public AboutViewModel(Assembly assInfo)
        {
            try
            {
                Assembly = assInfo;
                RefreshAssemblyInfo();
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
                throw;
            }
        }

        private Assembly Assembly
        {
            get => _assembly;
            set
            {
                // Notifications go out for the derived properties, but their cached backing fields
                // are not cleared here.
                if (_assembly == value)
                {
                    return;
                }

                _assembly = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(AssemblyFileName)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(AssemblyDate)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(Version)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(FileVersion)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(Assembly)));
            }
        }

        private string AssemblyFileName => _assemblyFileName ?? (_assemblyFileName = Assembly.Location);

        private string AssemblyDate
        {
            get
            {
                if (_assemblyDate != null)
                {
                    return _assemblyDate;
                }

                // A missing file returns an empty string without caching, so the check repeats on
                // the next read; only a found file's timestamp is cached.
                if (!System.IO.File.Exists(AssemblyFileName))
                {
                    return string.Empty;
                }

                // Formatted in the current culture and prefixed with " - ", so Version reads as
                // the file version followed by a dash and the file's last write time.
                _assemblyDate = " - " + Convert.ToString(System.IO.File.GetLastWriteTime(AssemblyFileName), System.Globalization.CultureInfo.CurrentCulture);

                return _assemblyDate;
            }
        }

        private string FileVersion => _assemblyVersion ?? (_assemblyVersion = Assembly.GetFileVersion());

        private string Version => _version ?? (_version = FileVersion + AssemblyDate);

        public List<InfoItem> InfoData
        {
            // Created empty on first read, so the Add methods never see a null list.
            get => _infoData ?? (_infoData = new List<InfoItem>());
            set
            {
                if (Equals(InfoData, value))
                {
                    return;
                }

                _infoData = value;
                NotifyOfPropertyChange(nameof(InfoData));
            }
        }

        private void RefreshAssemblyInfo()
        {
            AddInfoItem(Assembly.GetTitle(), Version);

            NotifyOfPropertyChange(nameof(InfoData));
        }

        public void AddInfoItem(string key, string value)
        {
            // Rows with a null or empty key or value are dropped silently; an empty title, for
            // example, leaves no first row at all.
            if (string.IsNullOrEmpty(key) || string.IsNullOrEmpty(value))
            {
                return;
            }

            InfoData.Add(new InfoItem
            {
                Key = key, Value = value
            });
            NotifyOfPropertyChange(nameof(InfoData));
        }

        public void AddSeparator()
        {
            // Bypasses the emptiness check in AddInfoItem, so this row has a null Key and Value.
            InfoData.Add(new InfoItem());
            NotifyOfPropertyChange(nameof(InfoData));
        }

        public void AddDirectoryPath()
        {
            AddInfoItem("Pfad", Assembly.GetDirectoryName());
        }

        private void AddCopyright()
        {
            AddInfoItem("Copyright", Assembly.GetCopyright());
        }

        public void AddSystemAndSupportInfo()
        {
            var os = new OsInfo();
            AddInfoItem("Betriebssystem", os.OsFullName);
            AddInfoItem("Version", os.OsVersion);
            AddSeparator();
            AddInfoItem("Support-Telefon", "+49 30 1234567 - 00");
            AddInfoItem("E-Mail", "support@vendor.example");
            AddCopyright();
        }

        public void ShowHompage()
        {
            System.Diagnostics.Process.Start("https://www.vendor.example");
        }

        public class InfoItem
        {
            public string Key { get; set; }

            public string Value { get; set; }
        }
    }
}
