using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.VRS.Administration.Console.ScannerConfiguration
{
	/// <summary>
	/// The kinds of node in the scanner tree.
	/// </summary>
	public enum DeviceType
	{
		Category,
		Manufacturer,
		Scanner,
		FileImport,
		Other
	}

	/// <summary>
	/// What a node of the scanner tree stands for.
	/// </summary>
	public class DeviceListNodeTag
	{
		public DeviceType tagType;
		public ScannerData.Manufacturer tagManufacturer;
		public ScannerData.ScannerInfo tagScanner;

		public DeviceListNodeTag(DeviceType type, ScannerData.Manufacturer manufacturer, ScannerData.ScannerInfo scanner)
		{
			tagType = type;
			tagManufacturer = manufacturer;
			tagScanner = scanner;
		}
	}
}

namespace Galtarix.VRS.Administration.Shared
{
	/// <summary>
	/// The program that shows the scanner configuration; it picks the parts of the panel shown.
	/// </summary>
	public enum StartupSource
	{
		Installer1,
		Application,
		Capture,
		CaptureCEB,
		AddScannerModal
	}

	/// <summary>
	/// Asks the host to close the window that holds the panel.
	/// </summary>
	public delegate void CloseDialog();

	/// <summary>
	/// Asks the host to show the help topic of the given name.
	/// </summary>
	public delegate void ShowHelp(string topic);

	/// <summary>
	/// A choice of a list: its shown name and its value.
	/// </summary>
	public class NamedValuePair
	{
		public NamedValuePair(string name, string value)
		{
			Name = name;
			Value = value;
		}

		public string Name { get; private set; }

		public string Value { get; private set; }

		public override string ToString()
		{
			return Name;
		}
	}

	/// <summary>
	/// A small window shown while the panel is busy.
	/// </summary>
	public class WaitForm : Form
	{
		public WaitForm()
		{
			Text = "Scanner Configuration";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			ControlBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			ClientSize = new Size(260, 60);
			Controls.Add(new Label { Text = "Please wait...", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
		}
	}
}

namespace Galtarix.VRS.Administration.Console.Common.Generic
{
	/// <summary>
	/// The images of a source: without or with the default mark.
	/// </summary>
	public enum ScannerDefaultSourceImageIndex
	{
		NoDefaultSource,
		YesDefaultSource
	}

	/// <summary>
	/// The source types of the scanner configuration.
	/// </summary>
	public enum ScannerSourceType
	{
		st_ISIS_Driver_AIPE_software_image_processing,
		st_ISIS_Driver_Software_image_processing,
		st_ISIS_Driver_AIPE_image_processing,
		st_ISIS_Driver,
		st_WIA_Driver_AIPE_software_image_processing,
		st_WIA_Driver_Software_image_processing,
		st_WIA_Driver_AIPE_image_processing,
		st_WIA_Driver,
		st_ASPI_Driver_AIPE_software_image_processing,
		st_ASPI_Driver,
		st_Import_Driver_Software_image_processing,
		st_Import_Driver
	}
}
