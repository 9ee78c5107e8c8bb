using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Windipoles
{
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
	[DebuggerNonUserCode]
	public class About : Form
	{
		private static ResourceManager resourceMan;

		private static CultureInfo resourceCulture;

		private IContainer components;

		private LinkLabel _LinkLabel1;

		private Label _Label2;

		private Label _Label1;

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					ResourceManager resourceManager = (resourceMan = new ResourceManager("Windipoles.About", typeof(About).Assembly));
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

		internal static Font Label1_Font
		{
			get
			{
				object obj = ResourceManager.GetObject("Label1.Font", resourceCulture);
				return (Font)obj;
			}
		}

		internal static ImeMode Label1_ImeMode
		{
			get
			{
				object @object = ResourceManager.GetObject("Label1.ImeMode", resourceCulture);
				return (ImeMode)Conversions.ToInteger(@object);
			}
		}

		internal static Point Label1_Location
		{
			get
			{
				object @object = ResourceManager.GetObject("Label1.Location", resourceCulture);
				object obj = @object;
				return (Point)((obj == null) ? new global::System.Drawing.Point(0, 0) : ((global::System.Drawing.Point)obj));
			}
		}

		internal static Size Label1_Size
		{
			get
			{
				object @object = ResourceManager.GetObject("Label1.Size", resourceCulture);
				object obj = @object;
				return (Size)((obj == null) ? new Size(0, 0) : ((global::System.Drawing.Size)obj));
			}
		}

		internal static int Label1_TabIndex
		{
			get
			{
				object @object = ResourceManager.GetObject("Label1.TabIndex", resourceCulture);
				return Conversions.ToInteger(@object);
			}
		}

		internal static string Label1_Text
		{
			get
			{
				return ResourceManager.GetString("Label1.Text", resourceCulture);
			}
		}

		internal static ContentAlignment Label1_TextAlign
		{
			get
			{
				object @object = ResourceManager.GetObject("Label1.TextAlign", resourceCulture);
				return (ContentAlignment)Conversions.ToInteger(@object);
			}
		}

		internal static bool Label2_AutoSize
		{
			get
			{
				object @object = ResourceManager.GetObject("Label2.AutoSize", resourceCulture);
				return Conversions.ToBoolean(@object);
			}
		}

		internal static Font Label2_Font
		{
			get
			{
				object obj = ResourceManager.GetObject("Label2.Font", resourceCulture);
				return (Font)obj;
			}
		}

		internal static Point Label2_Location
		{
			get
			{
				object @object = ResourceManager.GetObject("Label2.Location", resourceCulture);
				object obj = @object;
				return (Point)((obj == null) ? new global::System.Drawing.Point(0, 0) : ((global::System.Drawing.Point)obj));
			}
		}

		internal static Size Label2_Size
		{
			get
			{
				object @object = ResourceManager.GetObject("Label2.Size", resourceCulture);
				object obj = @object;
				return (Size)((obj == null) ? new Size(0, 0) : ((global::System.Drawing.Size)obj));
			}
		}

		internal static int Label2_TabIndex
		{
			get
			{
				object @object = ResourceManager.GetObject("Label2.TabIndex", resourceCulture);
				return Conversions.ToInteger(@object);
			}
		}

		internal static string Label2_Text
		{
			get
			{
				return ResourceManager.GetString("Label2.Text", resourceCulture);
			}
		}

		internal static Font LinkLabel1_Font
		{
			get
			{
				object obj = ResourceManager.GetObject("LinkLabel1.Font", resourceCulture);
				return (Font)obj;
			}
		}

		internal static ImeMode LinkLabel1_ImeMode
		{
			get
			{
				object @object = ResourceManager.GetObject("LinkLabel1.ImeMode", resourceCulture);
				return (ImeMode)Conversions.ToInteger(@object);
			}
		}

		internal static LinkArea LinkLabel1_LinkArea
		{
			get
			{
				object @object = ResourceManager.GetObject("LinkLabel1.LinkArea", resourceCulture);
				object obj = @object;
				return (LinkArea)((obj == null) ? default(LinkArea) : ((LinkArea)obj));
			}
		}

		internal static Point LinkLabel1_Location
		{
			get
			{
				object @object = ResourceManager.GetObject("LinkLabel1.Location", resourceCulture);
				object obj = @object;
				return (Point)((obj == null) ? new global::System.Drawing.Point(0, 0) : ((global::System.Drawing.Point)obj));
			}
		}

		internal static Size LinkLabel1_Size
		{
			get
			{
				object @object = ResourceManager.GetObject("LinkLabel1.Size", resourceCulture);
				object obj = @object;
				return (Size)((obj == null) ? new Size(0, 0) : ((global::System.Drawing.Size)obj));
			}
		}

		internal static int LinkLabel1_TabIndex
		{
			get
			{
				object @object = ResourceManager.GetObject("LinkLabel1.TabIndex", resourceCulture);
				return Conversions.ToInteger(@object);
			}
		}

		internal static string LinkLabel1_Text
		{
			get
			{
				return ResourceManager.GetString("LinkLabel1.Text", resourceCulture);
			}
		}

		internal static ContentAlignment LinkLabel1_TextAlign
		{
			get
			{
				object @object = ResourceManager.GetObject("LinkLabel1.TextAlign", resourceCulture);
				return (ContentAlignment)Conversions.ToInteger(@object);
			}
		}

		internal virtual LinkLabel LinkLabel1
		{
			get
			{
				return _LinkLabel1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				LinkLabelLinkClickedEventHandler handler = new LinkLabelLinkClickedEventHandler(LinkLabel1_LinkClicked);
				if (_LinkLabel1 != null)
				{
					_LinkLabel1.LinkClicked -= handler;
				}
				_LinkLabel1 = value;
				if (_LinkLabel1 != null)
				{
					_LinkLabel1.LinkClicked += handler;
				}
			}
		}

		internal virtual Label Label2
		{
			get
			{
				return _Label2;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_Label2 = value;
			}
		}

		internal virtual Label Label1
		{
			get
			{
				return _Label1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = new EventHandler(Label1_Click);
				if (_Label1 != null)
				{
					_Label1.Click -= handler;
				}
				_Label1 = value;
				if (_Label1 != null)
				{
					_Label1.Click += handler;
				}
			}
		}

		public About()
		{
			base.Load += new EventHandler(About_Load);
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(About));
			LinkLabel1 = new LinkLabel();
			Label1 = new Label();
			Label2 = new Label();
			SuspendLayout();
			LinkLabel1.BackColor = global::System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(LinkLabel1, "LinkLabel1");
			LinkLabel1.LinkColor = global::System.Drawing.Color.Navy;
			LinkLabel1.Name = "LinkLabel1";
			LinkLabel1.TabStop = true;
			Label1.BackColor = global::System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(Label1, "Label1");
			Label1.Name = "Label1";
			componentResourceManager.ApplyResources(Label2, "Label2");
			Label2.BackColor = global::System.Drawing.Color.Transparent;
			Label2.Name = "Label2";
			componentResourceManager.ApplyResources(this, "$this");
			BackgroundImage = Windipoles.My.Resources.Resource1.About_Ralraren;
			Controls.Add(Label2);
			Controls.Add(Label1);
			Controls.Add(LinkLabel1);
			FormBorderStyle = FormBorderStyle.Fixed3D;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "About";
			ResumeLayout(false);
			PerformLayout();
		}

		private void LinkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			Process.Start("http://www.vendor.example");
		}

		private void About_Load(object sender, EventArgs e)
		{
			try
			{
				string text = " " + Application.ProductVersion;
				if (Strings.Len(text) > 2 && Operators.CompareString(Strings.Right(text, 2), ".0", false) == 0)
				{
					text = Strings.Mid(text, 1, checked(Strings.Len(text) - 2));
				}
				Label label = Label1;
				label.Text = string.Concat(new string[]
				{
					label.Text,
					text
				});
				DateTime lastWriteTimeUtc = System.IO.File.GetLastWriteTimeUtc(Application.ExecutablePath);
				Label label2 = Label1;
				label2.Text = label2.Text + "\r\n" + string.Format("{0}/{1}/{2}", lastWriteTimeUtc.Year, lastWriteTimeUtc.Month, lastWriteTimeUtc.Day);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		private void Label1_Click(object sender, EventArgs e)
		{
		}
	}
}
