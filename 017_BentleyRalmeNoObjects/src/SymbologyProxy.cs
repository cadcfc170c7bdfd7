/*
 * Abstract contract for setting, clearing and templating an object's display symbology. Concrete
 * proxies come from a SymbologyProxyFactory and are attached to tracked objects by
 * SymbologyProxyProvider.
 */
using System;
using Bentley.EC.Persistence;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects
{
[CLSCompliant(false)]
		public abstract class SymbologyProxy
		{
				public abstract void ApplySymbologyFromTemplate(string templateName);
				public abstract void AttachTemplate(string templatePath);

				/// <summary>
				/// Not CLS-compliant because it takes uint parameters; the TransparentColor
				/// overload is the other form.
				/// </summary>
				[CLSCompliant(false)]
				public abstract void SetSymbology(uint color, uint weight, int style, string levelName);
				public abstract void SetSymbology(TransparentColor color, uint weight, int style, string levelName);
				public abstract void ClearSymbology();
		}
}
