using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Runtime.CompilerServices;

namespace Windipoles.My.Resources
{
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
	[DebuggerNonUserCode]
	internal class Resource1
	{
		private static ResourceManager resourceMan;

		private static CultureInfo resourceCulture;

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					ResourceManager resourceManager = (resourceMan = new ResourceManager("Windipoles.Resource1", typeof(Resource1).Assembly));
				}
				return resourceMan;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}

		internal static Bitmap About_Ralraren
		{
			get
			{
				object obj = ResourceManager.GetObject("About_Ralraren", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap capacitor
		{
			get
			{
				object obj = ResourceManager.GetObject("capacitor", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap capacitor1
		{
			get
			{
				object obj = ResourceManager.GetObject("capacitor1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap capacitorV
		{
			get
			{
				object obj = ResourceManager.GetObject("capacitorV", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap capacitorV1
		{
			get
			{
				object obj = ResourceManager.GetObject("capacitorV1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap ground
		{
			get
			{
				object obj = ResourceManager.GetObject("ground", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap groundH
		{
			get
			{
				object obj = ResourceManager.GetObject("groundH", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap groundInv
		{
			get
			{
				object obj = ResourceManager.GetObject("groundInv", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap groundInvRed
		{
			get
			{
				object obj = ResourceManager.GetObject("groundInvRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap groundRed
		{
			get
			{
				object obj = ResourceManager.GetObject("groundRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap groundRedH
		{
			get
			{
				object obj = ResourceManager.GetObject("groundRedH", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap inductor
		{
			get
			{
				object obj = ResourceManager.GetObject("inductor", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap inductor1
		{
			get
			{
				object obj = ResourceManager.GetObject("inductor1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap inductorV
		{
			get
			{
				object obj = ResourceManager.GetObject("inductorV", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap inductorV1
		{
			get
			{
				object obj = ResourceManager.GetObject("inductorV1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static byte[] L
		{
			get
			{
				object obj = ResourceManager.GetObject("L", resourceCulture);
				return (byte[])obj;
			}
		}

		internal static Bitmap link
		{
			get
			{
				object obj = ResourceManager.GetObject("link", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap linkInv
		{
			get
			{
				object obj = ResourceManager.GetObject("linkInv", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap linkInvRed
		{
			get
			{
				object obj = ResourceManager.GetObject("linkInvRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap linkRed
		{
			get
			{
				object obj = ResourceManager.GetObject("linkRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static byte[] Lv
		{
			get
			{
				object obj = ResourceManager.GetObject("Lv", resourceCulture);
				return (byte[])obj;
			}
		}

		internal static Bitmap moreLess
		{
			get
			{
				object obj = ResourceManager.GetObject("moreLess", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap moreLess1
		{
			get
			{
				object obj = ResourceManager.GetObject("moreLess1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap moreLessV
		{
			get
			{
				object obj = ResourceManager.GetObject("moreLessV", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap moreLessV1
		{
			get
			{
				object obj = ResourceManager.GetObject("moreLessV1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap pru
		{
			get
			{
				object obj = ResourceManager.GetObject("pru", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static byte[] r
		{
			get
			{
				object obj = ResourceManager.GetObject("r", resourceCulture);
				return (byte[])obj;
			}
		}

		internal static Bitmap rejilla
		{
			get
			{
				object obj = ResourceManager.GetObject("rejilla", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap resistor
		{
			get
			{
				object obj = ResourceManager.GetObject("resistor", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap resistor1
		{
			get
			{
				object obj = ResourceManager.GetObject("resistor1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap resistorV
		{
			get
			{
				object obj = ResourceManager.GetObject("resistorV", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap resistorV1
		{
			get
			{
				object obj = ResourceManager.GetObject("resistorV1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static byte[] Rv
		{
			get
			{
				object obj = ResourceManager.GetObject("Rv", resourceCulture);
				return (byte[])obj;
			}
		}

		internal static byte[] S2P
		{
			get
			{
				object obj = ResourceManager.GetObject("S2P", resourceCulture);
				return (byte[])obj;
			}
		}

		internal static Bitmap s2p1
		{
			get
			{
				object obj = ResourceManager.GetObject("s2p1", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap s2pRed
		{
			get
			{
				object obj = ResourceManager.GetObject("s2pRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap s3p
		{
			get
			{
				object obj = ResourceManager.GetObject("s3p", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap s3pRed
		{
			get
			{
				object obj = ResourceManager.GetObject("s3pRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap s4p
		{
			get
			{
				object obj = ResourceManager.GetObject("s4p", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap s4pRed
		{
			get
			{
				object obj = ResourceManager.GetObject("s4pRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap source
		{
			get
			{
				object obj = ResourceManager.GetObject("source", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap sourceV
		{
			get
			{
				object obj = ResourceManager.GetObject("sourceV", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap sourceVred
		{
			get
			{
				object obj = ResourceManager.GetObject("sourceVred", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap transformer
		{
			get
			{
				object obj = ResourceManager.GetObject("transformer", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap transformer___copia
		{
			get
			{
				object obj = ResourceManager.GetObject("transformer___copia", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static byte[] Transformer1
		{
			get
			{
				object obj = ResourceManager.GetObject("Transformer1", resourceCulture);
				return (byte[])obj;
			}
		}

		internal static Bitmap transformer2
		{
			get
			{
				object obj = ResourceManager.GetObject("transformer2", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap transformerRed
		{
			get
			{
				object obj = ResourceManager.GetObject("transformerRed", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal Resource1()
		{
		}
	}
}
