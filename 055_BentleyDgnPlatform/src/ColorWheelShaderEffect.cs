/*
 * Provides a WPF pixel-shader effect whose compiled shader is read from a resource embedded in the
 * assembly and shared by every instance.
 */
using System.IO;

using System.Windows;
using System.Windows.Media.Effects;

namespace Bentley.DgnPlatform
    {
    //=======================================================================================
    //! Shader effect that draws a color wheel.
    //=======================================================================================
    internal class ColorWheelShaderEffect : ShaderEffect
        {
        /// <summary>
        /// Static, so the embedded shader is loaded once and reused by every effect object.
        /// </summary>
        private static PixelShader s_shader;

        static ColorWheelShaderEffect ()
            {
            s_shader = new PixelShader ();
            // The name must match the embedded resource exactly.
            Stream shaderStream = typeof (ColorWheelShaderEffect).Assembly.GetManifestResourceStream ("Bentley.DgnPlatform.BasicRgbPicker.ColorWheelShader.ps");
            s_shader.SetStreamSource (shaderStream);
            }

        //---------------------------------------------------------------------------------------
        //! Constructor.
        //---------------------------------------------------------------------------------------
        public ColorWheelShaderEffect ()
            {
            // The static constructor has already run, so every instance points at the same loaded
            // shader.
            PixelShader = s_shader;
            }
        }
    }
