// Stand-in for the validation plug-in manager (ValPMgr), the host that loads validation plug-ins, which can't be
// had here: the plug-in interfaces, their events and results, and the setup and runtime data objects, held in
// memory. The host (here examples/DbValHost) fills them, calls the plug-in, and reads them back. Creating host
// data applies the work-arounds for Mono's ODBC GetSchema, modal dialog buttons and focus-change validation
// (stubs/MonoFixes), which the plug-ins need.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Galtarix.ValPMgr
{
    public enum DorvolinValPluginSetupEvent
    {
        DorvolinVpSetupShowPropertiesDialog,
        DorvolinVpSetupPublishWarnings,
        DorvolinVpSetupPublishErrors
    }

    /// <summary>
    /// Bit flags: a plug-in's RuntimeEventsCaught says which events the host sends it.
    /// </summary>
    [Flags]
    public enum DorvolinValPluginRuntimeEvent
    {
        DorvolinVpRuntimeLoadValidation = 1,
        DorvolinVpRuntimeDocumentPreProcess = 2,
        DorvolinVpRuntimeFieldPreProcess = 4,
        DorvolinVpRuntimeFieldPostProcess = 8,
        DorvolinVpRuntimeDocumentPostProcess = 16,
        DorvolinVpRuntimeUnloadValidation = 32,
        DorvolinVpRuntimeSaveDocument = 64,
        DorvolinVpRuntimeScriptEvent = 128
    }

    public enum DorvolinValPluginRuntimeResult
    {
        DorvolinValPluginRuntimeResultNonCustom,
        DorvolinValPluginRuntimeResultReject
    }

    /// <summary>
    /// The module that runs the validation.
    /// </summary>
    public enum DorvolinValPluginRuntimeCaller
    {
        DorvolinVpRuntimeCallerValidation,
        DorvolinVpRuntimeCallerVerification
    }

    public interface IValPluginSetup
    {
        void SetupEvent(DorvolinValPluginSetupEvent nEventType, ValPluginSetupData oSetupData);
    }

    public interface IValPluginRuntime
    {
        DorvolinValPluginRuntimeResult RuntimeEvent(DorvolinValPluginRuntimeEvent nEventType, ValPluginRuntimeData oRuntimeData);
        string RuntimeScriptEvent(ValPluginRuntimeData oRuntimeData, string strParam);
    }

    public interface IValPluginData
    {
        string Name { get; set; }
        string CustomStorageString { get; set; }
    }

    public interface IIndexFieldDefinition
    {
        string Name { get; }
    }

    public interface IIndexField
    {
        string Value { get; set; }
        int Confidence { get; set; }
    }

    public interface IValPluginSetupData : IValPluginData
    {
        IndexFieldDefinitions IndexFieldDefinitions { get; }
        void ReturnMessage(string strMessage);
    }

    public class IndexFieldDefinition : IIndexFieldDefinition
    {
        public string Name { get; set; }
    }

    public class IndexField : IIndexField
    {
        public string Value { get; set; }
        public int Confidence { get; set; }
    }

    /// <summary>
    /// The document class's index fields, by name; an unknown name throws KeyNotFoundException.
    /// </summary>
    public class IndexFieldDefinitions : IEnumerable<IIndexFieldDefinition>
    {
        private readonly List<IIndexFieldDefinition> m_oFields = new List<IIndexFieldDefinition>();

        public IndexFieldDefinitions(IEnumerable<string> oNames)
        {
            foreach (string strName in oNames)
            {
                m_oFields.Add(new IndexFieldDefinition { Name = strName });
            }
        }

        public IIndexFieldDefinition this[string strName]
        {
            get
            {
                IIndexFieldDefinition oField = m_oFields.Find(oDefinition => oDefinition.Name == strName);
                if (oField == null)
                {
                    throw new KeyNotFoundException("No index field " + strName);
                }
                return oField;
            }
        }

        public IEnumerator<IIndexFieldDefinition> GetEnumerator()
        {
            return m_oFields.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public abstract class ValPluginData : IValPluginData
    {
        static ValPluginData()
        {
            MonoFixes.OdbcSchema.Apply();
            MonoFixes.ModalButtons.Apply();
            MonoFixes.FocusValidation.Apply();
        }

        public string Name { get; set; }
        public string CustomStorageString { get; set; }
    }

    /// <summary>
    /// One validation's setup: the plug-in's messages from publishing are collected in Messages, and Apply raises
    /// Applied for the host to save the validation.
    /// </summary>
    public class ValPluginSetupData : ValPluginData, IValPluginSetupData
    {
        public ValPluginSetupData(IEnumerable<string> oIndexFieldNames)
        {
            IndexFieldDefinitions = new IndexFieldDefinitions(oIndexFieldNames);
            Messages = new List<string>();
        }

        public event EventHandler Applied;

        public IndexFieldDefinitions IndexFieldDefinitions { get; private set; }
        public int RuntimeEventsCaught { get; set; }
        public List<string> Messages { get; private set; }

        public void ReturnMessage(string strMessage)
        {
            Messages.Add(strMessage);
        }

        public void Apply()
        {
            if (Applied != null)
            {
                Applied(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>
    /// One document's validation at run time: its index fields by name (an unknown name throws
    /// KeyNotFoundException), the field being processed, and the plug-in's error message.
    /// </summary>
    public class ValPluginRuntimeData : ValPluginData
    {
        public ValPluginRuntimeData(IEnumerable<string> oIndexFieldNames)
        {
            IndexFields = new Dictionary<string, IIndexField>();
            foreach (string strName in oIndexFieldNames)
            {
                IndexFields.Add(strName, new IndexField { Value = "" });
            }
        }

        public Dictionary<string, IIndexField> IndexFields { get; private set; }
        public string IndexFieldName { get; set; }
        public DorvolinValPluginRuntimeCaller Caller { get; set; }
        public string ErrorMessage { get; set; }
    }
}
