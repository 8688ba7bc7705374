/*
 * Backs a settings dialog for live tracking and for recording. The constructor loads the current
 * values from Globals.Info into bindable properties and then draws preview swatches for each style
 * string. The style buttons open a chooser through a MapBasic expression, store the returned style
 * and redraw every swatch. While a chooser is open, the dialog is disabled and cannot be accepted
 * or cancelled. Accept writes the edited values back to Globals.Info. The tracking type and style
 * values are loaded, drawn and saved only when the view model was built in advanced mode.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows;
using System.Windows.Media.Imaging;
using CynoDor.GeoTracker.Types;
using static CynoDor.GeoTracker.Types.Data;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Shared.Extensions;
using CynoDor.SharedUI.Services.Contracts;
using MapInfo.AddIns.Common;
using MapInfo.Geometry;

namespace CynoDor.GeoTracker.ViewModels
{
    /// <summary>
    /// Holds editable copies of the settings; nothing reaches Globals.Info until Accept calls
    /// SaveData.
    /// </summary>
    internal sealed class TrackingSettingsViewModel : BaseWindowViewModel
    {
        #region Class-level declarations

        /// <summary>
        /// True only while SelectStyle is waiting on a chooser; CanAccept and CanCancel read it to
        /// block closing the dialog.
        /// </summary>
        private bool _modalDialogUp;
        private bool _isEnabled = true;
        /// <summary>
        /// Set once in the constructor, before LoadData and SetStyleImages, because both of them
        /// branch on it.
        /// </summary>
        private bool _isAdvanced;

        #endregion

        #region Constructor

        public TrackingSettingsViewModel(bool advanced)
        {
            DisplayName = Globals.Info.GetResourceString(UiResourceKey.TrackingSettingsTitle);

            // This must run before LoadData; otherwise the tracking values would be skipped
            // because the flag is still false.
            IsAdvanced = advanced;

            LoadData();
            // The swatches depend on the style strings that LoadData just filled in, so this call
            // has to come second.
            SetStyleImages();
        }

        #endregion

        #region Public Properties

        public override int HelpId { get; }

        /// <summary>
        /// This property is private, but it still raises change notifications, like the public
        /// flags do.
        /// </summary>
        private bool ModalDialogUp
        {
            get => _modalDialogUp;
            set
            {
                if (_modalDialogUp == value)
                {
                    return;
                }

                _modalDialogUp = value;
                OnPropertyChanged(() => ModalDialogUp);
            }
        }

        /// <summary>
        /// The constructor starts it as true; SelectStyle clears it for the duration of a chooser
        /// and sets it again in its finally block.
        /// </summary>
        public bool IsEnabled
        {
            get => _isEnabled;
            set
            {
                if (_isEnabled == value)
                {
                    return;
                }

                _isEnabled = value;
                OnPropertyChanged(() => IsEnabled);
            }
        }

        public bool IsAdvanced
        {
            get => _isAdvanced;
            set
            {
                if (_isAdvanced == value)
                {
                    return;
                }

                _isAdvanced = value;
                OnPropertyChanged(() => IsAdvanced);
            }
        }

        /// <summary>
        /// The pixel size passed to every swatch drawing call.
        /// </summary>
        public System.Drawing.Size ImageSize { get; } = new System.Drawing.Size(30, 30);
        /// <summary>
        /// Outline used for region swatches; its first and last points are both (0,19), so the six
        /// points form a closed ring inside a 19 by 19 box.
        /// </summary>
        private DPoint[] RegionPoints { get; } =
        {
            new DPoint(0.0d, 19.0d),
            new DPoint(11.0d, 13.0d),
            new DPoint(19.0d, 19.0d),
            new DPoint(19.0d, 0.0d),
            new DPoint(0.0d, 0.0d),
            new DPoint(0.0d, 19.0d),
        };
        /// <summary>
        /// A single diagonal from (0,0) to (19,19), used for line swatches.
        /// </summary>
        private DPoint[] LinePoints { get; } =
        {
            new DPoint(0.0d, 0.0d),
            new DPoint(19.0d, 19.0d),
        };

        private BitmapImage _trackingSymbolImage;
        public BitmapImage TrackingSymbolImage
        {
            get => _trackingSymbolImage;
            set
            {
                if (Equals(_trackingSymbolImage, value))
                {
                    return;
                }

                _trackingSymbolImage = value;
                OnPropertyChanged(() => TrackingSymbolImage);
            }
        }

        private BitmapImage _trackingLineImage;
        public BitmapImage TrackingLineImage
        {
            get => _trackingLineImage;
            set
            {
                if (Equals(_trackingLineImage, value))
                {
                    return;
                }

                _trackingLineImage = value;
                OnPropertyChanged(() => TrackingLineImage);
            }
        }

        private BitmapImage _trackingPenBrushImage;
        public BitmapImage TrackingPenBrushImage
        {
            get => _trackingPenBrushImage;
            set
            {
                if (Equals(_trackingPenBrushImage, value))
                {
                    return;
                }

                _trackingPenBrushImage = value;
                OnPropertyChanged(() => TrackingPenBrushImage);
            }
        }

        private BitmapImage _recordingSymbolImage;
        public BitmapImage RecordingSymbolImage
        {
            get => _recordingSymbolImage;
            set
            {
                if (Equals(_recordingSymbolImage, value))
                {
                    return;
                }

                _recordingSymbolImage = value;
                OnPropertyChanged(() => RecordingSymbolImage);
            }
        }

        private BitmapImage _recordingLineImage;
        public BitmapImage RecordingLineImage
        {
            get => _recordingLineImage;
            set
            {
                if (Equals(_recordingLineImage, value))
                {
                    return;
                }

                _recordingLineImage = value;
                OnPropertyChanged(() => RecordingLineImage);
            }
        }

        private BitmapImage _recordingPenBrushImage;
        public BitmapImage RecordingPenBrushImage
        {
            get => _recordingPenBrushImage;
            set
            {
                if (Equals(_recordingPenBrushImage, value))
                {
                    return;
                }

                _recordingPenBrushImage = value;
                OnPropertyChanged(() => RecordingPenBrushImage);
            }
        }

        /// <summary>
        /// Display text paired with a log type for the tracking choices. Circle, Symbol and
        /// PolyLine are offered here. The texts are read from resources when the field is
        /// initialised, before the constructor body runs.
        /// </summary>
        private List<KeyValuePair<string, LogTypeEnum>> _trackingGeomTypes = new List<KeyValuePair<string, LogTypeEnum>>
        {
            new KeyValuePair<string, LogTypeEnum>(Globals.Info.GetResourceString(UiResourceKey.Circle), LogTypeEnum.Circle),
            new KeyValuePair<string, LogTypeEnum>(Globals.Info.GetResourceString(UiResourceKey.Symbol), LogTypeEnum.Symbol),
            new KeyValuePair<string, LogTypeEnum>(Globals.Info.GetResourceString(UiResourceKey.PolyLine), LogTypeEnum.PolyLine),
        };
        public List<KeyValuePair<string, LogTypeEnum>> TrackingGeomTypes
        {
            get => _trackingGeomTypes;
            set
            {
                // Equals on lists compares references here, so assigning a new list with the same
                // contents still raises a notification.
                if (Equals(TrackingGeomTypes, value))
                {
                    return;
                }

                _trackingGeomTypes = value;
                OnPropertyChanged(() => TrackingGeomTypes);
            }
        }

        /// <summary>
        /// The recording choices differ from the tracking ones: they offer Line and Polygon, and
        /// there is no Circle.
        /// </summary>
        private List<KeyValuePair<string, LogTypeEnum>> _recordingGeomTypes = new List<KeyValuePair<string, LogTypeEnum>>
        {
            new KeyValuePair<string, LogTypeEnum>(Globals.Info.GetResourceString(UiResourceKey.Symbol), LogTypeEnum.Symbol),
            new KeyValuePair<string, LogTypeEnum>(Globals.Info.GetResourceString(UiResourceKey.Line), LogTypeEnum.Line),
            new KeyValuePair<string, LogTypeEnum>(Globals.Info.GetResourceString(UiResourceKey.PolyLine), LogTypeEnum.PolyLine),
            new KeyValuePair<string, LogTypeEnum>(Globals.Info.GetResourceString(UiResourceKey.Polygon), LogTypeEnum.Polygon),
        };
        public List<KeyValuePair<string, LogTypeEnum>> RecordingGeomTypes
        {
            get => _recordingGeomTypes;
            set
            {
                if (Equals(RecordingGeomTypes, value))
                {
                    return;
                }

                _recordingGeomTypes = value;
                OnPropertyChanged(() => RecordingGeomTypes);
            }
        }

        private double _trackingTolerance;
        public double TrackingTolerance
        {
            get => _trackingTolerance;
            set
            {
                if (_trackingTolerance == value)
                {
                    return;
                }

                _trackingTolerance = value;
                OnPropertyChanged(() => TrackingTolerance);
            }
        }

        private LogTypeEnum _trackingType;
        public LogTypeEnum TrackingType
        {
            get => _trackingType;
            set
            {
                if (_trackingType == value)
                {
                    return;
                }

                _trackingType = value;
                OnPropertyChanged(() => TrackingType);
            }
        }

        private string _trackingSymbolStyle;
        public string TrackingSymbolStyle
        {
            get => _trackingSymbolStyle;
            set
            {
                // Style strings are compared ordinally, so a value that differs only by case still
                // counts as a change and raises a notification.
                if (string.Equals(_trackingSymbolStyle, value, StringComparison.Ordinal))
                {
                    return;
                }

                _trackingSymbolStyle = value;
                OnPropertyChanged(() => TrackingSymbolStyle);
            }
        }

        private string _trackingLineStyle;
        public string TrackingLineStyle
        {
            get => _trackingLineStyle;
            set
            {
                if (string.Equals(_trackingLineStyle, value, StringComparison.Ordinal))
                {
                    return;
                }

                _trackingLineStyle = value;
                OnPropertyChanged(() => TrackingLineStyle);
            }
        }

        private string _trackingPenBrushStyle;
        public string TrackingPenBrushStyle
        {
            get => _trackingPenBrushStyle;
            set
            {
                if (string.Equals(_trackingPenBrushStyle, value, StringComparison.Ordinal))
                {
                    return;
                }

                _trackingPenBrushStyle = value;
                OnPropertyChanged(() => TrackingPenBrushStyle);
            }
        }

        private LogTypeEnum _recordingType;
        public LogTypeEnum RecordingType
        {
            get => _recordingType;
            set
            {
                if (_recordingType == value)
                {
                    return;
                }

                _recordingType = value;
                OnPropertyChanged(() => RecordingType);
            }
        }

        private string _recordingFolder;
        public string RecordingFolder
        {
            get => _recordingFolder;
            set
            {
                if (string.Equals(_recordingFolder, value, StringComparison.Ordinal))
                {
                    return;
                }

                _recordingFolder = value;
                OnPropertyChanged(() => RecordingFolder);
            }
        }

        private string _recordingSymbolStyle;
        public string RecordingSymbolStyle
        {
            get => _recordingSymbolStyle;
            set
            {
                if (string.Equals(_recordingSymbolStyle, value, StringComparison.Ordinal))
                {
                    return;
                }

                _recordingSymbolStyle = value;
                OnPropertyChanged(() => RecordingSymbolStyle);
            }
        }

        private string _recordingLineStyle;
        public string RecordingLineStyle
        {
            get => _recordingLineStyle;
            set
            {
                if (string.Equals(_recordingLineStyle, value, StringComparison.Ordinal))
                {
                    return;
                }

                _recordingLineStyle = value;
                OnPropertyChanged(() => RecordingLineStyle);
            }
        }

        private string _recordingPenBrushStyle;
        public string RecordingPenBrushStyle
        {
            get => _recordingPenBrushStyle;
            set
            {
                if (string.Equals(_recordingPenBrushStyle, value, StringComparison.Ordinal))
                {
                    return;
                }

                _recordingPenBrushStyle = value;
                OnPropertyChanged(() => RecordingPenBrushStyle);
            }
        }

        private bool _printDebug;
        public bool PrintDebug
        {
            get => _printDebug;
            set
            {
                if (_printDebug == value)
                {
                    return;
                }

                _printDebug = value;
                OnPropertyChanged(() => PrintDebug);
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Each of the six Select*Style handlers follows the same pattern: it passes the current
        /// style to the chooser, keeps whatever SelectStyle returns, and then redraws the swatches.
        /// </summary>
        public void SelectTrackingSymbolStyle(object sender, RoutedEventArgs e)
        {
            TrackingSymbolStyle = SelectStyle(StyleTypeEnum.Symbol, TrackingSymbolStyle);

            // SetStyleImages redraws every swatch, not only the one that changed; this is how the
            // new style reaches its preview image.
            SetStyleImages();
        }
        public void SelectTrackingLineStyle(object sender, RoutedEventArgs e)
        {
            TrackingLineStyle = SelectStyle(StyleTypeEnum.Pen, TrackingLineStyle);

            SetStyleImages();
        }
        public void SelectTrackingPenBrushStyle(object sender, RoutedEventArgs e)
        {
            TrackingPenBrushStyle = SelectStyle(StyleTypeEnum.PenBrush, TrackingPenBrushStyle);

            SetStyleImages();
        }

        public void SelectRecordingSymbolStyle(object sender, RoutedEventArgs e)
        {
            RecordingSymbolStyle = SelectStyle(StyleTypeEnum.Symbol, RecordingSymbolStyle);

            SetStyleImages();
        }
        public void SelectRecordingLineStyle(object sender, RoutedEventArgs e)
        {
            RecordingLineStyle = SelectStyle(StyleTypeEnum.Pen, RecordingLineStyle);

            SetStyleImages();
        }
        public void SelectRecordingPenBrushStyle(object sender, RoutedEventArgs e)
        {
            RecordingPenBrushStyle = SelectStyle(StyleTypeEnum.PenBrush, RecordingPenBrushStyle);

            SetStyleImages();
        }

        /// <summary>
        /// Opens a folder browser that starts at the current recording folder. It falls back to the
        /// temp path when that value is empty or names a folder that does not exist.
        /// </summary>
        public void SelectRecordingFolder(object sender, RoutedEventArgs e)
        {
            try
            {
                var folderService = Globals.GetService<IFolderBrowserService>();
                folderService.SelectedPath = RecordingFolder.IsEmpty() || !System.IO.Directory.Exists(RecordingFolder)
                    ? System.IO.Path.GetTempPath() // set default to Windows Temp folder
                    : RecordingFolder;
                folderService.RootFolder = Environment.SpecialFolder.MyComputer;
                // MyView() supplies the owner window for the browser dialog.
                folderService.ShowDialog(MyView());

                // The path is read back from the service after the dialog returns, whatever the
                // outcome of the dialog.
                RecordingFolder = folderService.SelectedPath;
            }
            catch (Exception exc)
            {
                // Any failure is shown to the user rather than thrown, so the settings dialog
                // stays open.
                Globals.Info.Message.Show(exc);
            }
        }

        /// <summary>
        /// Both cancel and accept are refused while a style chooser is open, which keeps the dialog
        /// from closing underneath it.
        /// </summary>
        public override bool CanCancel()
        {
            return (!ModalDialogUp);
        }

        public override bool CanAccept()
        {
            return (!ModalDialogUp);
        }

        public override void Accept()
        {
            // Values are copied into Globals.Info before the base Accept runs, so the base
            // handling already sees the updated settings.
            SaveData();

            base.Accept();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Copies the current settings into the properties through their setters, so each change
        /// raises a notification. In basic mode the four tracking type and style properties keep
        /// their defaults: the first enum value and null strings.
        /// </summary>
        private void LoadData()
        {
            // The tolerance is loaded in both modes; only the tracking type and styles are gated
            // by IsAdvanced.
            TrackingTolerance = Globals.Info.TrackingTolerance;
            if (IsAdvanced)
            {
                TrackingType = Globals.Info.TrackingType;
                TrackingSymbolStyle = Globals.Info.TrackingSymbolStyle;
                TrackingLineStyle = Globals.Info.TrackingLineStyle;
                TrackingPenBrushStyle = Globals.Info.TrackingPenBrushStyle;
            }

            RecordingType = Globals.Info.RecordingType;
            RecordingFolder = Globals.Info.RecordingFolder;
            RecordingSymbolStyle = Globals.Info.RecordingSymbolStyle;
            RecordingLineStyle = Globals.Info.RecordingLineStyle;
            RecordingPenBrushStyle = Globals.Info.RecordingPenBrushStyle;
            PrintDebug = Globals.Info.PrintDebug;
        }

        /// <summary>
        /// Mirrors LoadData field for field. Because of this, a basic-mode dialog never overwrites
        /// the stored tracking type or styles with its unloaded defaults.
        /// </summary>
        private void SaveData()
        {
            Globals.Info.TrackingTolerance = TrackingTolerance;
            if (IsAdvanced)
            {
                Globals.Info.TrackingType = TrackingType;
                Globals.Info.TrackingSymbolStyle = TrackingSymbolStyle;
                Globals.Info.TrackingLineStyle = TrackingLineStyle;
                Globals.Info.TrackingPenBrushStyle = TrackingPenBrushStyle;
            }

            Globals.Info.RecordingType = RecordingType;
            Globals.Info.RecordingFolder = RecordingFolder;
            Globals.Info.RecordingSymbolStyle = RecordingSymbolStyle;
            Globals.Info.RecordingLineStyle = RecordingLineStyle;
            Globals.Info.RecordingPenBrushStyle = RecordingPenBrushStyle;
            Globals.Info.PrintDebug = PrintDebug;
        }

        /// <summary>
        /// Builds six preview images from the style strings through MiPro. Each one gets ImageSize,
        /// plus the line or region points where the shape needs them.
        /// </summary>
        private void SetStyleImages()
        {
            // The tracking swatches are skipped in basic mode, where their style strings were
            // never loaded.
            if (IsAdvanced)
            {
                TrackingSymbolImage = Globals.Info.MiPro.DrawPointStyleSwatch(ImageSize, TrackingSymbolStyle);
                TrackingLineImage = Globals.Info.MiPro.DrawLineStyleSwatch(ImageSize, LinePoints, TrackingLineStyle);
                TrackingPenBrushImage = Globals.Info.MiPro.DrawRegionStyleSwatch(ImageSize, RegionPoints, TrackingPenBrushStyle);
            }

            RecordingSymbolImage = Globals.Info.MiPro.DrawPointStyleSwatch(ImageSize, RecordingSymbolStyle);
            RecordingLineImage = Globals.Info.MiPro.DrawLineStyleSwatch(ImageSize, LinePoints, RecordingLineStyle);
            RecordingPenBrushImage = Globals.Info.MiPro.DrawRegionStyleSwatch(ImageSize, RegionPoints, RecordingPenBrushStyle);
        }

        /// <summary>
        /// Asks the host to show its style chooser and returns the chosen style string. If the
        /// result is empty, currentStyle is returned unchanged.
        /// </summary>
        private string SelectStyle(StyleTypeEnum styletype, string currentStyle)
        {
            // The dialog is disabled, and marked as having a modal chooser up, before the command
            // is evaluated, so no other input or close happens while the chooser is open.
            IsEnabled = false;
            ModalDialogUp = true;
            // Character code 34 is the double quote; it wraps the converted style so that it is
            // passed to the MapBasic function as a string literal.
            const char delim = (char)34;

            string cmd;
            switch (styletype)
            {
                case StyleTypeEnum.Symbol:
                    // For example, with the Symbol type the command becomes ChooseSymbol followed
                    // by the converted current style, wrapped in quotes and parentheses; the other
                    // cases differ only in the function name.
                    cmd = "ChooseSymbol(" + $"{delim}{currentStyle.ToMapBasicString()}{delim})";
                    break;
                case StyleTypeEnum.Pen:
                    cmd = "ChoosePen(" + $"{delim}{currentStyle.ToMapBasicString()}{delim})";
                    break;
                case StyleTypeEnum.Brush:
                    cmd = "ChooseBrush(" + $"{delim}{currentStyle.ToMapBasicString()}{delim})";
                    break;
                case StyleTypeEnum.PenBrush:
                    cmd = "ChoosePenAndBrush(" + $"{delim}{currentStyle.ToMapBasicString()}{delim})";
                    break;
                default:
                    throw new ArgumentOutOfRangeException(nameof(styletype), styletype, null);
            }

            try
            {
                // The MapBasic function is evaluated by the host, and its result comes back as a
                // string.
                var result = Globals.Info.MiPro.EvalMapBasicCommand(cmd);
                // An empty result keeps the previous style, so the property setter in the caller
                // sees no change and raises no notification.
                return result.IsNotEmpty() ? result : currentStyle;
            }
            finally
            {
                // The finally block re-enables the dialog and clears the modal flag even when
                // evaluation throws, so CanAccept and CanCancel work again afterwards.
                IsEnabled = true;
                ModalDialogUp = false;
            }
        }
        #endregion

        /// <summary>
        /// Picks the chooser function that SelectStyle builds; PenBrush maps to the combined
        /// pen-and-brush chooser used for region styles.
        /// </summary>
        public enum StyleTypeEnum
        {
            Symbol,
            Pen,
            Brush,
            PenBrush,
        }
    }
}
