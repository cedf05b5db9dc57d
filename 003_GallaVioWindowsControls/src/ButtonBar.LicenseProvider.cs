/*
 * Supplies licenses to the component-model licensing system for the control. GetLicense checks
 * only the usage mode: in design mode it returns a license whose key is the requested type's full
 * name, and otherwise a runtime license with a fixed key. The instance and allowExceptions
 * arguments are never read, so every call gets a license. Neither license holds resources, so both
 * Dispose methods are empty.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Reflection;

namespace GallaVio.Windows.Controls
{
	public partial class ButtonBar : Control
	{
		#region ItemConnection Class
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class ItemConnection : LicenseProvider
		{
			private const string web = "http://www.gallavio.example/buttonbar.net/";

			[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
			sealed class ConnectR : License
			{
				public override string LicenseKey
				{
					get { return "Runtime"; }
				}

				public override void Dispose()
				{
				}
			}

			[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
			sealed class ConnectD : License
			{
				private LicenseProvider owner;
				private Type type;

				public ConnectD(LicenseProvider owner, Type type)
				{
					this.owner = owner;
					this.type = type;
				}

				public override string LicenseKey
				{
					get { return type.FullName; }
				}

				public override void Dispose()
				{
				}
			}

			/// <summary>
			/// The result depends only on context.UsageMode. For example, a form running outside
			/// the designer gets a ConnectR whose key is always "Runtime".
			/// </summary>
			public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
			{
				if (context.UsageMode == LicenseUsageMode.Designtime)
				{
					return new ConnectD(this, type);
				}

				return new ConnectR();
			}
		}
		#endregion
	}
}
