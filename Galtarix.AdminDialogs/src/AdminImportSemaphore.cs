/*
 * Holds semaphores over a batch class and the definitions it depends on, keyed by definition ID so
 * each is seized once, and releases them together. SeizeBatchClass finds the batch class by name
 * through the admin session. It then seizes the batch class, its document classes, its folder
 * classes and every field type in the session. The session must be supplied through the
 * constructor or SetAbsAdminSession before seizing. Relinquish releases and disposes every held
 * semaphore and empties the dictionaries, so the same object can seize again afterwards.
 */
using System;
using System.Collections.Generic;

using Galtarix.AbsDB;

using Galtarix.ASBU.Interop;
using Galtarix.CaptureDataObjects;

namespace Galtarix.AdminDialogs {
    public sealed class AdminImportSemaphore {


        /// <summary>
        /// Session used to find batch classes and list field types; this class only holds it and
        /// never releases it.
        /// </summary>
        AbsAdminSession m_oAbsAdminSession;

        #region class fields
        
        /// <summary>
        /// One dictionary per kind of definition maps its ID to the semaphore seized for it; a key
        /// being present means that ID is currently held.
        /// </summary>
        Dictionary<int, BatchClassSemaphore> m_oBatchSemaphoreList = new Dictionary<int, BatchClassSemaphore>();
        Dictionary<int, DocumentClassSemaphore> m_oDocSemaphoreList = new Dictionary<int, DocumentClassSemaphore>();
        Dictionary<int, FolderClassSemaphore> m_oFolderSemaphoreList = new Dictionary<int, FolderClassSemaphore>();
        Dictionary<int, FieldTypeSemaphore> m_oFieldTypeSemaphoreList = new Dictionary<int, FieldTypeSemaphore>();


        #endregion

        public AdminImportSemaphore() {
        }
        public AdminImportSemaphore(AbsAdminSession oAdminSession) {
            m_oAbsAdminSession = oAdminSession;
        }

        public void SetAbsAdminSession(AbsAdminSession oAdminSession) {
            m_oAbsAdminSession = oAdminSession;
        }

        #region section of methods for seize semophores
        public void SeizeBatchClass(string strBatchClassName) {
            // Checked here because the parameterless constructor leaves the session unset.
            if (m_oAbsAdminSession == null) {
                throw new ArgumentNullException("AbsAdminSession");
            }
            AbsBatchDef oBatchDef = FindBatchClass(m_oAbsAdminSession, strBatchClassName);
            // An unknown name seizes nothing and does not throw.
            if (oBatchDef != null) {
                int nBatchID = oBatchDef.BatchDefID;
                // A batch class already held is skipped entirely, so its documents, folders and
                // field types are not enumerated again.
                if (!m_oBatchSemaphoreList.ContainsKey(nBatchID)) {
                    BatchClassSemaphore oBatchSemaphore = new BatchClassSemaphore();
                    // The entry is added before Seize, so if Seize throws, the semaphore is still
                    // in the dictionary and Relinquish will process it.
                    m_oBatchSemaphoreList.Add(nBatchID, oBatchSemaphore);
                    oBatchSemaphore.Seize(nBatchID);

                    SeizeBatchClassDocs(oBatchDef);
                    SeizeBatchClassFolders(oBatchDef);
                    // Field types come from the session rather than the batch class, so every
                    // field type is seized; later calls for other batch classes skip the IDs
                    // already held.
                    SeizeBatchClassFieldTypes();
                }
            }
        }
        #endregion

        public void Relinquish() {
            // this order is important because we dont want to remove component 
            // if it's still hold onto some subcomponentes
            RelinquishBatchSemaphores();
            RelinquishDocSemaphores();
            RelinquishFolderSemaphores();
            RelinquishFieldTypeSemaphores();
        }

        private void SeizeBatchClassDocs(AbsBatchDef oBatchDef) {   //has to be done using Absolute objects instead of bkobjects
            // Document classes shared by several batch classes are held once, because the ID check
            // skips any seized through an earlier batch class.
            AbsDocumentDefColl oABSDocDefColl = oBatchDef.GetDocumentDefColl((int)BatchOrder.BATCH_ORDER_UNORDERED, AbsCollType.IN_DEFINITION_ORDER);
            using (new ComDisposer(oABSDocDefColl)) {
                System.Collections.IEnumerator oEnum = oABSDocDefColl.GetEnumerator();
                while (oEnum.MoveNext()) {
                    AbsDocumentDef oABSDocDef = (AbsDocumentDef) oEnum.Current;
                    if (!m_oDocSemaphoreList.ContainsKey(oABSDocDef.DocDefID)) {
                        DocumentClassSemaphore oDocSemaphore = new DocumentClassSemaphore();
                        m_oDocSemaphoreList.Add(oABSDocDef.DocDefID, oDocSemaphore);
                        oDocSemaphore.Seize(oABSDocDef.DocDefID);
                    }
                }
            }
        }
        private void SeizeBatchClassFolders(AbsBatchDef oBatchDef) {   //has to be done using Absolute objects instead of bkobjects
            AbsFolderDefColl oABSFolderDefColl = oBatchDef.GetFolderDefColl((int)BatchOrder.BATCH_ORDER_UNORDERED, AbsCollType.IN_DEFINITION_ORDER);
            using (new ComDisposer(oABSFolderDefColl)) {
                System.Collections.IEnumerator oEnum = oABSFolderDefColl.GetEnumerator();
                while (oEnum.MoveNext()) {
                    AbsFolderDef oABSFolderDef = (AbsFolderDef) oEnum.Current;
                    if (!m_oFolderSemaphoreList.ContainsKey(oABSFolderDef.FolderDefID)) {
                        FolderClassSemaphore oFolderSemaphore = new FolderClassSemaphore();
                        m_oFolderSemaphoreList.Add(oABSFolderDef.FolderDefID, oFolderSemaphore);
                        oFolderSemaphore.Seize(oABSFolderDef.FolderDefID);
                    }
                }
            }
        }
        private void SeizeBatchClassFieldTypes() {   //has to be done using Absolute objects instead of bkobjects
            AbsFieldDefColl oABSFieldDefColl = m_oAbsAdminSession.GetFieldDefColl((int)BatchOrder.BATCH_ORDER_UNORDERED, AbsCollType.IN_DEFINITION_ORDER);
            using (new ComDisposer(oABSFieldDefColl)) {
                System.Collections.IEnumerator oEnum = oABSFieldDefColl.GetEnumerator();
                while (oEnum.MoveNext()) {
                    AbsFieldDef oABSFieldTypeDef = (AbsFieldDef) oEnum.Current;
                    if (!m_oFieldTypeSemaphoreList.ContainsKey(oABSFieldTypeDef.FieldDefID)) {
                        FieldTypeSemaphore oFieldSemaphore = new FieldTypeSemaphore();
                        m_oFieldTypeSemaphoreList.Add(oABSFieldTypeDef.FieldDefID, oFieldSemaphore);
                        oFieldSemaphore.Seize(oABSFieldTypeDef.FieldDefID);
                    }
                }
            }
        }

        #region helpers for Relinquish method
        private void RelinquishBatchSemaphores() {

            // Each held semaphore is relinquished and then disposed. The dictionary is cleared
            // only after the loop, since removing entries while enumerating Keys would throw.
            foreach (int nBatchDefID in m_oBatchSemaphoreList.Keys) {
                BatchClassSemaphore oBatchClassSemaphore = m_oBatchSemaphoreList[nBatchDefID];
                oBatchClassSemaphore.Relinquish();
                oBatchClassSemaphore.Dispose();
            }
            m_oBatchSemaphoreList.Clear();
        }

        private void RelinquishDocSemaphores() {

            foreach (int nDocDefID in m_oDocSemaphoreList.Keys) {
                DocumentClassSemaphore oDocClassSemaphore = m_oDocSemaphoreList[nDocDefID];
                oDocClassSemaphore.Relinquish();
                oDocClassSemaphore.Dispose();
            }
            m_oDocSemaphoreList.Clear();
        }

        private void RelinquishFolderSemaphores() {

            foreach (int nFolderDefID in m_oFolderSemaphoreList.Keys) {
                FolderClassSemaphore oFolderClassSemaphore = m_oFolderSemaphoreList[nFolderDefID];
                oFolderClassSemaphore.Relinquish();
                oFolderClassSemaphore.Dispose();
            }
            m_oFolderSemaphoreList.Clear();
        }

        private void RelinquishFieldTypeSemaphores() {

            foreach (int nFieldTypeDefID in m_oFieldTypeSemaphoreList.Keys) {
                FieldTypeSemaphore oFieldTypeSemaphore = m_oFieldTypeSemaphoreList[nFieldTypeDefID];
                oFieldTypeSemaphore.Relinquish();
                oFieldTypeSemaphore.Dispose();
            }
            m_oFieldTypeSemaphoreList.Clear();
        }

        #endregion

        /// <summary>
        /// Walks all batch classes and returns the first whose name matches exactly,
        /// case-sensitively, through string.Equals; returns null when none matches.
        /// </summary>
        private AbsBatchDef FindBatchClass(AbsAdminSession session, string strBatchClassname) {

            AbsBatchDefColl oBatchDefAbsColl = session.GetBatchDefColl((int)BatchOrder.BATCH_ORDER_UNORDERED, AbsCollType.IN_DEFINITION_ORDER);
            using (new ComDisposer(oBatchDefAbsColl)) {
                System.Collections.IEnumerator oBatchDefEnum = oBatchDefAbsColl.GetEnumerator();
                while (oBatchDefEnum.MoveNext()) {
                    AbsBatchDef oBatchDef = (AbsBatchDef) oBatchDefEnum.Current;
                    if (oBatchDef.Name.Equals(strBatchClassname)) {
                        return oBatchDef;
                    }
                }
            }
            return null;

        }
    }
}
