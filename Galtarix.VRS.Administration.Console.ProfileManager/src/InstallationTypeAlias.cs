// The panel's InstallationType is the repository client's, also where the VRS UI library
// declares one of the same name.
global using InstallationType = Galtarix.VRS.Administration.Console.VRSRepository.InstallationType;
