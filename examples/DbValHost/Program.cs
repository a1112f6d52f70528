// Example host of the database validation plug-in (013): does the validation plug-in manager's part for one
// validation of a document class whose index fields are CustomerId, Name, City, Balance and Joined. The
// validation (its name, the plug-in's custom storage and the runtime events it catches) is kept in a file.
//   DbValHost setup FILE                 the plug-in's properties dialog; Apply and OK save the validation
//   DbValHost publish FILE               the plug-in's publish warnings and errors
//   DbValHost run FILE [FIELD=VALUE ...] [-verification]
//                                        one document: load, the events the plug-in catches, unload
//   DbValHost script FILE VALUE SQL [TYPE]
//                                        a script's lookup: SQL with one ? for the value (of .NET type TYPE)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security;
using System.Xml.Linq;
using DbValPlugin;
using Galtarix.ValPMgr;

namespace DbValHost
{
    public static class Program
    {
        public static readonly string[] IndexFields = { "CustomerId", "Name", "City", "Balance", "Joined" };

        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("Usage: DbValHost setup|publish FILE | run FILE [FIELD=VALUE ...] [-verification] | script FILE VALUE SQL [TYPE]");
                return 1;
            }
            XElement oValidation = File.Exists(args[1]) ? XElement.Load(args[1]) : new XElement("Validation", new XAttribute("Name", "Customer lookup"), new XAttribute("Events", 0));
            switch (args[0])
            {
                case "setup":
                    ValPluginSetupData oSetup = SetupData(oValidation);
                    oSetup.Applied += (oSender, e) =>
                    {
                        oValidation.SetAttributeValue("Name", oSetup.Name);
                        oValidation.SetAttributeValue("Events", oSetup.RuntimeEventsCaught);
                        oValidation.Value = oSetup.CustomStorageString;
                        oValidation.Save(args[1]);
                        Console.WriteLine("Saved {0} (runtime events {1})", oSetup.Name, oSetup.RuntimeEventsCaught);
                    };
                    ((IValPluginSetup) new DbValPluginSetup()).SetupEvent(DorvolinValPluginSetupEvent.DorvolinVpSetupShowPropertiesDialog, oSetup);
                    return 0;
                case "publish":
                    ValPluginSetupData oPublish = SetupData(oValidation);
                    IValPluginSetup oPlugin = new DbValPluginSetup();
                    oPlugin.SetupEvent(DorvolinValPluginSetupEvent.DorvolinVpSetupPublishWarnings, oPublish);
                    oPlugin.SetupEvent(DorvolinValPluginSetupEvent.DorvolinVpSetupPublishErrors, oPublish);
                    Console.WriteLine(oPublish.Messages.Count == 0 ? "Published without messages" : string.Join(Environment.NewLine, oPublish.Messages));
                    return oPublish.Messages.Count;
                case "run":
                    ValPluginRuntimeData oDocument = RuntimeData(oValidation);
                    foreach (string strArg in args.Skip(2).Where(strArg => strArg.Contains("=")))
                    {
                        oDocument.IndexFields[strArg.Substring(0, strArg.IndexOf('='))].Value = strArg.Substring(strArg.IndexOf('=') + 1);
                    }
                    oDocument.Caller = args.Contains("-verification") ? DorvolinValPluginRuntimeCaller.DorvolinVpRuntimeCallerVerification : DorvolinValPluginRuntimeCaller.DorvolinVpRuntimeCallerValidation;
                    DorvolinValPluginRuntimeResult eResult;
                    try
                    {
                        eResult = RunDocument((int) oValidation.Attribute("Events"), oDocument);
                    }
                    catch (Exception e)
                    {
                        return Failed(e);
                    }
                    foreach (string strField in IndexFields)
                    {
                        Console.WriteLine("{0} = {1}", strField, oDocument.IndexFields[strField].Value);
                    }
                    Console.WriteLine("Result: {0} {1}", eResult, oDocument.ErrorMessage);
                    return eResult == DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom ? 0 : 2;
                case "script":
                    ValPluginRuntimeData oScriptData = RuntimeData(oValidation);
                    IValPluginRuntime oRuntime = new DbValPluginRuntime();
                    oRuntime.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeLoadValidation, oScriptData);
                    oScriptData.IndexFields[oScriptData.IndexFieldName].Value = args[2];
                    try
                    {
                        Console.WriteLine(oRuntime.RuntimeScriptEvent(oScriptData, string.Format("<Q><CommandText ParameterDataType=\"{0}\">{1}</CommandText></Q>",
                            args.Length > 4 ? args[4] : "System.String", SecurityElement.Escape(args[3]))));
                    }
                    catch (Exception e)
                    {
                        return Failed(e);
                    }
                    oRuntime.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeUnloadValidation, oScriptData);
                    return 0;
            }
            Console.WriteLine("Unknown command " + args[0]);
            return 1;
        }

        /// <summary>
        /// The host's part when the plug-in throws: it reports the exception and ends the document or script with it.
        /// </summary>
        private static int Failed(Exception e)
        {
            Console.WriteLine("{0}: {1}", e.GetType().FullName, e.Message);
            return 3;
        }

        public static ValPluginSetupData SetupData(XElement oValidation)
        {
            return new ValPluginSetupData(IndexFields) { Name = (string) oValidation.Attribute("Name"), CustomStorageString = oValidation.Value };
        }

        /// <summary>
        /// The document's data; the field being processed is the validation's input field.
        /// </summary>
        public static ValPluginRuntimeData RuntimeData(XElement oValidation)
        {
            ValPluginRuntimeData oData = new ValPluginRuntimeData(IndexFields) { Name = (string) oValidation.Attribute("Name"), CustomStorageString = oValidation.Value };
            oData.IndexFieldName = (string) XElement.Parse(oData.CustomStorageString).Attribute("InputIndexField");
            return oData;
        }

        /// <summary>
        /// Sends the plug-in, in the order a document is processed, the events it catches; stops at a rejection.
        /// </summary>
        public static DorvolinValPluginRuntimeResult RunDocument(int nEventsCaught, ValPluginRuntimeData oDocument)
        {
            DorvolinValPluginRuntimeResult eResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom;
            using (DbValPluginRuntime oPlugin = new DbValPluginRuntime())
            {
                IValPluginRuntime oRuntime = oPlugin;
                foreach (DorvolinValPluginRuntimeEvent eEvent in new[] { DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeLoadValidation,
                    DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeDocumentPreProcess, DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeFieldPreProcess,
                    DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeFieldPostProcess, DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeDocumentPostProcess })
                {
                    if ((nEventsCaught & (int) eEvent) != 0 && eResult == DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom)
                    {
                        eResult = oRuntime.RuntimeEvent(eEvent, oDocument);
                    }
                }
                oRuntime.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeUnloadValidation, oDocument);
            }
            return eResult;
        }
    }
}
