namespace Galtarix.VRS.Administration.Console.Tools.Properties
{
	using System;

	/// <summary>
	///   A strongly-typed resource class, for looking up localized strings, etc.
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
	[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
	[global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
	internal class Resources
	{
		private static global::System.Resources.ResourceManager resourceMan;

		private static global::System.Globalization.CultureInfo resourceCulture;

		[global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
		internal Resources()
		{
		}

		/// <summary>
		///   Returns the cached ResourceManager instance used by this class.
		/// </summary>
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Galtarix.VRS.Administration.Console.Tools.Properties.Resources", typeof(Resources).Assembly);
					resourceMan = temp;
				}
				return resourceMan;
			}
		}

		/// <summary>
		///   Overrides the current thread's CurrentUICulture property for all
		///   resource lookups using this strongly typed resource class.
		/// </summary>
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Globalization.CultureInfo Culture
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

		internal static string ApplicationName
		{
			get
			{
				return ResourceManager.GetString("ApplicationName", resourceCulture);
			}
		}

		internal static string Caption_Download
		{
			get
			{
				return ResourceManager.GetString("Caption_Download", resourceCulture);
			}
		}

		internal static string Caption_DownloadSharedProfiles
		{
			get
			{
				return ResourceManager.GetString("Caption_DownloadSharedProfiles", resourceCulture);
			}
		}

		internal static string Caption_DownloadSharedTrainingData
		{
			get
			{
				return ResourceManager.GetString("Caption_DownloadSharedTrainingData", resourceCulture);
			}
		}

		internal static string Caption_Publish
		{
			get
			{
				return ResourceManager.GetString("Caption_Publish", resourceCulture);
			}
		}

		internal static string Error_VACAcceptNotStarted
		{
			get
			{
				return ResourceManager.GetString("Error_VACAcceptNotStarted", resourceCulture);
			}
		}

		internal static string Error_VACRegisterNotStarted
		{
			get
			{
				return ResourceManager.GetString("Error_VACRegisterNotStarted", resourceCulture);
			}
		}

		internal static string Ex_FileDoesNotExist
		{
			get
			{
				return ResourceManager.GetString("Ex_FileDoesNotExist", resourceCulture);
			}
		}

		internal static string Ex_UnhandledException
		{
			get
			{
				return ResourceManager.GetString("Ex_UnhandledException", resourceCulture);
			}
		}

		internal static string Exception_VACAccept
		{
			get
			{
				return ResourceManager.GetString("Exception_VACAccept", resourceCulture);
			}
		}

		internal static string Exception_VACRegister
		{
			get
			{
				return ResourceManager.GetString("Exception_VACRegister", resourceCulture);
			}
		}

		internal static string HelpManager_Error_NotInitialized
		{
			get
			{
				return ResourceManager.GetString("HelpManager_Error_NotInitialized", resourceCulture);
			}
		}

		internal static string LogInfo_WritingToEventLog
		{
			get
			{
				return ResourceManager.GetString("LogInfo_WritingToEventLog", resourceCulture);
			}
		}

		internal static string LogManager_InitializationException
		{
			get
			{
				return ResourceManager.GetString("LogManager_InitializationException", resourceCulture);
			}
		}

		internal static string OEMResourceManager_Error_NotInitialized
		{
			get
			{
				return ResourceManager.GetString("OEMResourceManager_Error_NotInitialized", resourceCulture);
			}
		}

		internal static string Question_FileExists
		{
			get
			{
				return ResourceManager.GetString("Question_FileExists", resourceCulture);
			}
		}

		internal static System.Drawing.Bitmap VACAboutElite
		{
			get
			{
				object obj = ResourceManager.GetObject("VACAboutElite", resourceCulture);
				return ((System.Drawing.Bitmap)(obj));
			}
		}

		internal static System.Drawing.Bitmap VACAboutVRS
		{
			get
			{
				object obj = ResourceManager.GetObject("VACAboutVRS", resourceCulture);
				return ((System.Drawing.Bitmap)(obj));
			}
		}

		internal static string Warning_DownloadSharedProfiles
		{
			get
			{
				return ResourceManager.GetString("Warning_DownloadSharedProfiles", resourceCulture);
			}
		}

		internal static string Warning_DownloadSharedTrainingData
		{
			get
			{
				return ResourceManager.GetString("Warning_DownloadSharedTrainingData", resourceCulture);
			}
		}

		internal static string Warning_VACAcceptRunning
		{
			get
			{
				return ResourceManager.GetString("Warning_VACAcceptRunning", resourceCulture);
			}
		}

		internal static string Warning_VACRegisterRunning
		{
			get
			{
				return ResourceManager.GetString("Warning_VACRegisterRunning", resourceCulture);
			}
		}
	}
}
