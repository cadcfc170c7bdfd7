using System;
using System.Runtime.InteropServices;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Interop;
using System.Windows.Media.Imaging;
using System.ComponentModel;

namespace Bentley.DgnPlatform
    {
    //=======================================================================================
    //! Converts an icon name string (i.e. the "ICompColor" in ICompColor.png) into a BitmapSource for displaying 
    //! the icon. The converter parameter should be set to the icon name.
    //=======================================================================================
    internal class IconToImageSourceConverter : IValueConverter
        {
        /// <summary>
        /// Used as both the requested icon width and height and the bitmap crop size, so the icon
        /// is always square.
        /// </summary>
        private int m_iconDim;

        [DllImport ("DgnView2.dll", CharSet=CharSet.Unicode, EntryPoint="dgnView_createIconFromDgnViewRsc")]
        private static extern IntPtr CreateIconFromDgnViewRsc (string iconName, int width, int height);

        [DllImport ("user32.dll", SetLastError=true)]
        private static extern bool DestroyIcon (IntPtr hIcon);

        public int IconDim {
            get { return m_iconDim; }
            set { m_iconDim = value; }
            }

        //-----------------------------------------------------------------------------------
        //! Passes the icon name (file base name) to CreateIconFromDgnViewRsc to get an
        //! HICON (IntPtr) to the icon.  Then we pass this IntPtr to
        //! CreateBitmapSourceFromHIcon to return a BitmapSource for display.
        //-----------------------------------------------------------------------------------
        public object Convert (object value, Type targetType, object parameter, CultureInfo culture)
            {
            // The parameter carries the icon name, not the bound value; a non-string parameter is
            // passed as null.
            IntPtr iconPtr = CreateIconFromDgnViewRsc (parameter as string, IconDim, IconDim);
            // The source rectangle must fit within the icon; an IconDim of zero or larger than the
            // created icon makes this call fail.
            try
                {
                return Imaging.CreateBitmapSourceFromHIcon (iconPtr, new Int32Rect (0, 0, IconDim, IconDim), BitmapSizeOptions.FromEmptyOptions ());
                }
            finally
                {
                if (iconPtr != IntPtr.Zero)
                    DestroyIcon (iconPtr);
                }
            }

        public object ConvertBack (object value, Type targetType, object parameter, CultureInfo culture)
            {
            // Icons are display-only, so only one-way bindings are supported.
            throw new NotImplementedException ();
            }
        }

    //=======================================================================================
    //! IF value equals converter parameter THEN value = EqualsValue property ELSE NotEqualsValue property
    //=======================================================================================
    internal class ValueIfEqualsConverter : IValueConverter
        {
        public object EqualsValue { get; set; }
        public object NotEqualsValue { get; set; }

        public object Convert (object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
            // Two nulls count as equal; a null value against a non-null parameter does not.
            if (value == null)
                {
                // Normally Equality with a null value is always done using the "is" keyword,
                // but parameter here needs to be strictly typed as an object. So we need to
                // have special logic for a null value.
                if (parameter != null)
                    {
                    return NotEqualsValue;
                    }

                return EqualsValue;
                }

            // A non-null value never equals a null parameter.
            if (parameter == null)
                return NotEqualsValue;

            // Equals is used only when both sides have the same runtime type, so a boxed 1 and 1L
            // are routed to the conversion path below.
            if (parameter.GetType ().Equals (value.GetType ()))
                {
                if (!value.Equals (parameter))
                    {
                    return NotEqualsValue;
                    }
                else
                    {
                    return EqualsValue;
                    }
                }
            else
                {
                // When we get here parmeter doesn't exactly match the type of value. This can
                // happen when binding to an enum. The XAML parser in this case will pass parameter
                // as a string. What we need to do is get the type converter based on the value to enum
                // value and use that to convert the parameter from a string to the actual enum
                // type we are comparing.

                TypeConverter converter = TypeDescriptor.GetConverter (value.GetType ());
                // For enums this parses a XAML string such as "Red" into the enum value before
                // comparing; if the string is not a valid member, ConvertFrom throws rather than
                // returning NotEqualsValue.
                if (converter != null && converter.CanConvertFrom (parameter.GetType ()))
                    {
                    if (!value.Equals (converter.ConvertFrom (parameter)))
                        {
                        return NotEqualsValue;
                        }
                    else
                        {
                        return EqualsValue;
                        }
                    }

                // If all else fails try NotEquals.
                return NotEqualsValue;
                }
            }

        public object ConvertBack (object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
            throw new NotImplementedException ();
            }
        }
    }
