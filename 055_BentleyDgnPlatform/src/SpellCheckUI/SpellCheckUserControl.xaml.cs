/*
 * Backs a spell-check panel. The host supplies the misspelled word, a proposed replacement and a
 * list of suggestions through dependency properties, and gets the user's choices back as events.
 * Each private click handler checks that its event has subscribers and raises it with the original
 * sender and arguments, so all dictionary and replacement work stays with the host. ZoomFactor is
 * kept between MinZoom and MaxZoom by a coerce callback. Pressing Enter in the new-word field acts
 * like the change button, and whenever the new word's binding target updates, the field selects
 * its whole text and takes focus.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace Bentley.DgnPlatform.SpellCheckUI
    {
    public partial class SpellCheckUserControl : UserControl
        {
        #region Dependency Properties
        public static readonly DependencyProperty BadWordProperty =
            DependencyProperty.Register("BadWord", typeof(string), typeof(SpellCheckUserControl));

        public static readonly DependencyProperty NewWordProperty =
            DependencyProperty.Register("NewWord", typeof(string), typeof(SpellCheckUserControl));

        /// <summary>
        /// No default metadata is given, so the suggestions stay null until the host assigns a
        /// sequence.
        /// </summary>
        public static readonly DependencyProperty SuggestedWordsProperty =
            DependencyProperty.Register("SuggestedWords", typeof(IEnumerable<string>), typeof(SpellCheckUserControl));

        /// <summary>
        /// This and the other boolean properties without metadata default to false.
        /// </summary>
        public static readonly DependencyProperty UserDictionariesEnabledProperty =
            DependencyProperty.Register("UserDictionariesEnabled", typeof(bool), typeof(SpellCheckUserControl));

        public static readonly DependencyProperty ShowOptionsProperty =
            DependencyProperty.Register("ShowOptions", typeof(bool), typeof(SpellCheckUserControl));

        /// <summary>
        /// Defaults to 10 and is passed through CoerceZoomFactor on every set. For example, with
        /// the default bounds of 0 and 40, setting 55 stores 40 and setting -3 stores 0.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorProperty =
            DependencyProperty.Register("ZoomFactor", typeof(int), typeof(SpellCheckUserControl),
                new FrameworkPropertyMetadata(10, FrameworkPropertyMetadataOptions.None, null,
                new CoerceValueCallback(CoerceZoomFactor)));

        /// <summary>
        /// Has no change callback, so changing MinZoom later does not re-coerce a ZoomFactor that
        /// is already stored.
        /// </summary>
        public static readonly DependencyProperty MinZoomProperty =
            DependencyProperty.Register("MinZoom", typeof(int), typeof(SpellCheckUserControl),
                new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.None, null, null));

        /// <summary>
        /// Defaults to 40. Nothing here checks that it stays at or above MinZoom.
        /// </summary>
        public static readonly DependencyProperty MaxZoomProperty =
            DependencyProperty.Register("MaxZoom", typeof(int), typeof(SpellCheckUserControl),
                new FrameworkPropertyMetadata(40, FrameworkPropertyMetadataOptions.None, null, null));

        public static readonly DependencyProperty RotationEnabledProperty =
            DependencyProperty.Register("RotationEnabled", typeof(bool), typeof(SpellCheckUserControl));

        public static readonly DependencyProperty AnimationEnabledProperty =
            DependencyProperty.Register("AnimationEnabled", typeof(bool), typeof(SpellCheckUserControl));
        #endregion

        #region Constructor
        public SpellCheckUserControl()
            {
            // Must run before FocusNewWordField or any handler that uses m_newWordField.
            InitializeComponent();
            }
        #endregion

        #region Public Properties
        public string BadWord
            {
            get { return (string)GetValue(BadWordProperty); }
            set { SetValue(BadWordProperty, value); }
            }

        public string NewWord
            {
            get { return (string)GetValue(NewWordProperty); }
            set { SetValue(NewWordProperty, value); }
            }

        public IEnumerable<string> SuggestedWords
            {
            get { return (IEnumerable<string>)GetValue(SuggestedWordsProperty); }
            set { SetValue(SuggestedWordsProperty, value); }
            }

        public bool UserDictionariesEnabled
            {
            get { return (bool)GetValue(UserDictionariesEnabledProperty); }
            set { SetValue(UserDictionariesEnabledProperty, value); }
            }

        public bool ShowOptions
            {
            get { return (bool)GetValue(ShowOptionsProperty); }
            set { SetValue(ShowOptionsProperty, value); }
            }

        public int ZoomFactor
            {
            get { return (int)GetValue(ZoomFactorProperty); }
            set { SetValue(ZoomFactorProperty, value); }
            }

        /// <summary>
        /// Clamps against the control's current bounds. The minimum is applied first and the
        /// maximum second, so if MinZoom were 30 and MaxZoom 20, a value of 10 becomes 30 and then
        /// 20, and the maximum wins.
        /// </summary>
        private static object CoerceZoomFactor(DependencyObject d, object value)
            {
            SpellCheckUserControl _this = (SpellCheckUserControl)d;
            int zoomFactor = (int)value;

            if (zoomFactor < _this.MinZoom)
                {
                zoomFactor = _this.MinZoom;
                }
            if (zoomFactor > _this.MaxZoom)
                {
                zoomFactor = _this.MaxZoom;
                }

            return zoomFactor;
            }

        public int MinZoom
            {
            get { return (int)GetValue(MinZoomProperty); }
            set { SetValue(MinZoomProperty, value); }
            }

        public int MaxZoom
            {
            get { return (int)GetValue(MaxZoomProperty); }
            set { SetValue(MaxZoomProperty, value); }
            }

        public bool RotationEnabled
            {
            get { return (bool)GetValue(RotationEnabledProperty); }
            set { SetValue(RotationEnabledProperty, value); }
            }

        public bool AnimationEnabled
            {
            get { return (bool)GetValue(AnimationEnabledProperty); }
            set { SetValue(AnimationEnabledProperty, value); }
            }
        #endregion

        #region Public Events
        /// <summary>
        /// Each event is raised only when it has at least one subscriber. Apart from the Enter key
        /// path, it passes along the sender and arguments from the UI element that triggered it.
        /// </summary>
        public event RoutedEventHandler AddWord;
        public event RoutedEventHandler IgnoreWord;
        public event RoutedEventHandler IgnoreAll;
        public event RoutedEventHandler ManageDictionaries;
        public event RoutedEventHandler ChangeWord;
        public event RoutedEventHandler ChangeAll;
        public event RoutedEventHandler WindowWillClose;
        public event MouseButtonEventHandler SuggestedWordsDoubleClick;
        #endregion

        #region Public Functions
        /// <summary>
        /// Lets the host move keyboard focus to the replacement text box, for example after showing
        /// a new misspelled word.
        /// </summary>
        public void FocusNewWordField()
            {
            m_newWordField.Focus();
            }
        #endregion

        #region Private Functions
        /// <summary>
        /// This handler and the click handlers after it follow one pattern: they do nothing when
        /// their event has no subscribers.
        /// </summary>
        private void AddToDictionary_Click(object sender, RoutedEventArgs e)
            {
            if (AddWord != null)
                {
                AddWord(sender, e);
                }
            }

        private void IgnoreWord_Click(object sender, RoutedEventArgs e)
            {
            if (IgnoreWord != null)
                {
                IgnoreWord(sender, e);
                }
            }

        private void IgnoreAll_Click(object sender, RoutedEventArgs e)
            {
            if (IgnoreAll != null)
                {
                IgnoreAll(sender, e);
                }
            }

        private void ManageDictionaries_Click(object sender, RoutedEventArgs e)
            {
            if (ManageDictionaries != null)
                {
                ManageDictionaries(sender, e);
                }
            }

        private void ChangeWord_Click(object sender, RoutedEventArgs e)
            {
            if (ChangeWord != null)
                {
                ChangeWord(sender, e);
                }
            }

        private void ChangeAll_Click(object sender, RoutedEventArgs e)
            {
            if (ChangeAll != null)
                {
                ChangeAll(sender, e);
                }
            }

        /// <summary>
        /// Does not close anything itself. The host decides what to do when WindowWillClose is
        /// raised.
        /// </summary>
        private void Close_Click(object sender, RoutedEventArgs e)
            {
            if (WindowWillClose != null)
                {
                WindowWillClose(sender, e);
                }
            }

        /// <summary>
        /// Reacts on key release. Subscribers to ChangeWord receive a null sender and null
        /// arguments on this path, so they must not rely on either.
        /// </summary>
        private void NewWordField_KeyUp(object sender, KeyEventArgs e)
            {
            if (e.Key == Key.Enter)
                {
                ChangeWord_Click(null, null);
                // Marks the key event handled so it stops routing further once the change is
                // requested.
                e.Handled = true;
                return;
                }
            }

        private void OnNewWordTargetUpdated(object sender, DataTransferEventArgs e)
            {
            // Uses an as-cast with no null check, so the sender is expected to be a
            // SelectOnFocusTextBox.
            Bentley.UI.Controls.Wpf.SelectOnFocusTextBox newWordField = sender as Bentley.UI.Controls.Wpf.SelectOnFocusTextBox;
            // Selecting the whole word means the user's next keystroke replaces the proposed text
            // instead of appending to it.
            newWordField.SelectAll();
            newWordField.Focus();
            }

        /// <summary>
        /// Forwards the mouse arguments unchanged, so the host can tell which suggestion was
        /// double-clicked from the sender or the event source.
        /// </summary>
        private void OnSuggestedWordsDoubleClick(object sender, MouseButtonEventArgs e)
            {
            if (SuggestedWordsDoubleClick != null)
                {
                SuggestedWordsDoubleClick(sender, e);
                }
            }

        private void NewWordField_KeyDown(object sender, KeyEventArgs e)
            {

            }
        #endregion
        }
    }
