/*
 * Creates one loader for the process and, while constructing it, searches a fixed table of engine
 * plug-in assemblies located relative to this assembly's folder. A candidate is accepted only if
 * its public key matches this assembly's key and its strong-name signature verifies; the first
 * OCREngineFactory subclass found in it is then instantiated. GetInstance builds the loader under
 * a static lock, so the factory is already set, or left null, before any caller receives the
 * instance. GetOCREngineFactory then hands out that single factory, which stays null when no
 * listed engine passed every check.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Security;
using System.Runtime.InteropServices;

namespace Galtarix.Vrs.Ocr
{
    public class OcrEngineLoader
    {
        #region private-utility-class

        /// <summary>
        /// Pairs a DLL path, relative to this assembly's directory, with the two character arrays
        /// that are passed unchanged, with their lengths, to that engine's factory constructor.
        /// </summary>
        internal class WellKnownEngine
        {
            public string DllPath;
            public char[] LicFile;
            public char[] Key;
            
            public WellKnownEngine(string strDllPath, char[] arrLicFile, char[] arrKey)
            {
                DllPath = strDllPath;
                LicFile = arrLicFile;
                Key = arrKey;
            }
        }
        #endregion

        /// <summary>
        /// Guards both the creation of the singleton and reads of the factory field.
        /// </summary>
        private static object sm_objectLck = new object();
        private static OcrEngineLoader m_oInstance = null;
        /// <summary>
        /// Assigned at most once, inside LoadEngine during construction; remains null when no
        /// candidate qualified or creating the factory threw.
        /// </summary>
        private OCREngineFactory m_oOnlyOneOCREngineFactory;

        /// <summary>
        /// Native strong-name verification from the .NET Framework runtime; where this library
        /// cannot be loaded, IsSignatureValid falls back to Mono.
        /// </summary>
        [DllImport("mscoree.dll", CharSet = CharSet.Unicode)]
        [return: MarshalAs(UnmanagedType.U1)]
        private static extern bool StrongNameSignatureVerificationEx(string wszFilePath, [MarshalAs(UnmanagedType.U1)] bool fForceVerification, [MarshalAs(UnmanagedType.U1)] ref bool pfWasVerified);
        
        /// <summary>
        /// Private, so instances come only from GetInstance; the whole engine search runs here,
        /// once.
        /// </summary>
        private OcrEngineLoader()
        {
            LoadEngine();
        }

        /// <summary>
        /// Returns singleton instance of the object
        /// </summary>
        /// <returns></returns>
        public static OcrEngineLoader GetInstance()
        {
            lock (sm_objectLck)
            {
                // Creation happens under the lock so concurrent first callers share one instance
                // and LoadEngine runs only once.
                if (m_oInstance == null)
                    m_oInstance = new OcrEngineLoader();
                return m_oInstance;
            }
        }

        /// <summary>
        /// Returns OCR Engine factory loaded dynamically
        /// </summary>
        /// <returns></returns>
        public OCREngineFactory GetOCREngineFactory()
        {
            lock (sm_objectLck)
            {
                return this.m_oOnlyOneOCREngineFactory;
            }
        }
        
        /// <summary>
        /// This method attempts to locate a well known OCR engine dll next to this assembly,
        /// verifies that it is signed with the same key and creates its engine factory.
        /// </summary>
        private void LoadEngine()
        {   
            // Candidates are tried in table order and the first one that passes verification wins.
            WellKnownEngine[] arrWellKnownEngines = 
            {
                new WellKnownEngine("OmniPage\\Galtarix.Vrs.OmniPageOcr.dll", new char[] { 'K', 'f', 'x', 'O', 'c', 'r', '.', 'l', 'c', 'x', 'z' }, "REPLACE_WITH_ENGINE_KEY".ToCharArray())
            };

            Assembly oExecutingAssemlby = Assembly.GetExecutingAssembly();

            // Candidate paths are resolved against the folder holding this assembly, not the
            // current working directory.
            FileInfo oFileInfo = new FileInfo(oExecutingAssemlby.Location);
            String strDirectory = oFileInfo.DirectoryName;

            // An engine must be found because this assembly is signed with specific private key.
            bool bFoundEngine = false;
            try
            {
                // This assembly's own public key; a candidate must carry exactly the same key
                // bytes to be loaded.
                byte[] publickeys = oExecutingAssemlby.GetName().GetPublicKey();

                foreach (var oEngine in arrWellKnownEngines)
                {
                    if (!string.IsNullOrEmpty(oEngine.DllPath))
                    {
                        string strPathFullName = Path.Combine(strDirectory, oEngine.DllPath);
                        // Missing files are skipped so the next candidate is tried.
                        if (File.Exists(strPathFullName))
                        {
                            try
                            {
                                Type theType = null;
                                if (VerifyAndLoad(strPathFullName, publickeys, ref theType))
                                {
                                    if (theType != null)
                                    {
                                        // The argument order must match a factory constructor
                                        // taking byte[], int, char[], int, char[], int; otherwise
                                        // CreateInstance throws, the catch below absorbs it, and
                                        // the loop moves on to the next candidate.
                                        object[] parameters = new object[] { publickeys, publickeys.Length, oEngine.LicFile, oEngine.LicFile.Length, oEngine.Key, oEngine.Key.Length };
                                        this.m_oOnlyOneOCREngineFactory = (OCREngineFactory)Activator.CreateInstance(theType, parameters);
                                        bFoundEngine = true;
                                    }
                                }
                                if (bFoundEngine)
                                {
                                    break;
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
            } 
        }

        // Verifies the strong-name signature of the file. Mono has no mscoree.dll; there its own
        // Mono.Security library verifies the signature against the public key.
        private static bool IsSignatureValid(string strFullPath, byte[] publickeys)
        {
            bool bWasVerified = false;
            try
            {
                // Only the native return value decides the result; bWasVerified is filled in but
                // not consulted.
                return StrongNameSignatureVerificationEx(strFullPath, true, ref bWasVerified);
            }
            catch (DllNotFoundException)
            {
                // Reached only when mscoree.dll cannot be loaded; with throwOnError set to true, a
                // missing Mono.Security assembly raises an exception instead of returning null.
                Type oStrongName = Type.GetType("Mono.Security.StrongName, Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756", true);
                // Constructs Mono's StrongName from the candidate's own public key and invokes
                // Verify(string) on the file through reflection.
                return (bool)oStrongName.GetMethod("Verify", new Type[] { typeof(string) }).Invoke(Activator.CreateInstance(oStrongName, publickeys), new object[] { strFullPath });
            }
        }

        // Verify the assembly is signed with specific private key.
        // If it does, return true and the engine factory implementation's Type.
        private bool VerifyAndLoad(String strFullPath, byte[] publickeys, ref Type oType)
        {
            bool bSucc = false;
            try
            {
                AssemblyName asmName = AssemblyName.GetAssemblyName(strFullPath);
                byte[] asmpublickeys = asmName.GetPublicKey();
                // A null key on either side, or keys of different lengths, skips the checks and
                // leaves the result false.
                if (publickeys != null && asmpublickeys != null && publickeys.Length == asmpublickeys.Length)
                {
                    // Key equality and a valid signature must both hold before the assembly is
                    // loaded into the process.
                    if (publickeys.SequenceEqual(asmpublickeys) && IsSignatureValid(strFullPath, asmpublickeys))
                    {
                        Assembly theAssembly = Assembly.LoadFrom(strFullPath);
                        Type[] asmTypes = null;
                        try
                        {
                            asmTypes = theAssembly.GetTypes();
                        }
                        catch (ReflectionTypeLoadException typeLoadException)
                        {
                            // When some types fail to load, Types holds the loadable ones and null
                            // for the rest, which is why the loop below tests for null.
                            asmTypes = typeLoadException.Types;
                        }
                        Type oBaseType = typeof(Galtarix.Vrs.Ocr.OCREngineFactory);
                        foreach (Type type in asmTypes)
                        {
                            // IsSubclassOf excludes OCREngineFactory itself, and the first
                            // matching class in type order is taken.
                            if (type != null && type.IsClass && type.IsSubclassOf(oBaseType))
                            {
                                // Found It.
                                oType = type;
                                bSucc = true;
                                break;
                            } // if
                        } //foreach
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            catch
            {
                throw;
            } 
            return bSucc;
        }
    }
}
