// Namespaces VrsTrayManager imports that hold nothing it uses (parts of the VRS common library).
namespace GaltarixVRS.Common.UI { }
namespace GaltarixVRS.ImageResources { }
