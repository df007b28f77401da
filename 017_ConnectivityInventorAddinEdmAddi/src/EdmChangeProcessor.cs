/*
 * Wraps an Inventor change processor and routes its native callbacks through
 * EdmTranscriptWrapper.dll to a parent EdmChangeRequest and EdmChangeDefinition. SetBaseProcessor,
 * called directly or through either Connect overload, forces Transact off and registers four
 * delegates with the native wrapper. The execute, read and write callbacks forward to the parent
 * request only when EdmAddInServer.kSupportTranscripting is set. Terminate always runs and ends a
 * replay on the parent definition. The parents must be set through SetParentRequest and
 * SetParentDefinition before any callback fires, and Detach clears them again.
 */
using System.Runtime.InteropServices;
using System;
using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    /// <summary>
    /// Summary description for EdmChangeProcessor.
    /// </summary>
    internal class EdmChangeProcessor
    {
        /// <summary>
        /// Native entry point that runs the change processor it is given.
        /// </summary>
        [DllImport("EdmTranscriptWrapper.dll")]
        private static extern void TranscriptExecute(Inventor.ChangeProcessorObject t);
        /// <summary>
        /// Registers the callbacks in a fixed order: execute, read, write, terminate. This matches
        /// the delegate arguments passed in SetBaseProcessor.
        /// </summary>
        [DllImport("EdmTranscriptWrapper.dll")]
        private static extern void TranscriptCallBacks(Inventor.ChangeProcessorObject t,
            ChangeProcessorOnExecute f1, ChangeProcessorOnReadFromScript f2, ChangeProcessorOnWriteToScript f3, ChangeProcessorOnTerminate f4);

        protected Inventor.Application m_inventorApp;
        protected Inventor.ChangeProcessor m_changeProcessor;
        protected EdmChangeDefinition m_parentChangeDef;
        protected EdmChangeRequest m_parentChangeRequest;
        private Delegate[] m_callBacks;


        public Inventor.Application InventorApplication
        {
            set
            {
                m_inventorApp = value;
            }
        }

        const string EdmTranscriptWrapper = "EdmTranscriptWrapper.dll";
        public void Connect(Inventor.ChangeProcessor changeProcessorObj)
        {
            SetBaseProcessor(changeProcessorObj);
        }

        // invokes a change directly it will not transact unless the
        // request is explicitly called by the user

        public void Connect(Inventor.Application application,
            string changeDefinition, Inventor._Document doc)
        {
            // Looks up the named definition under the add-in's registered GUID, creates a
            // non-transacting processor and runs it. The finally block drops the processor and
            // both parent references even if execution throws, so any parents set before this call
            // are gone afterwards.
            try
            {
                Inventor.ChangeManager changeMgr = application.ChangeManager;
                Inventor.ChangeDefinitions changeDefinitions =
                    changeMgr[EdmAddInServer.kAddinGUID_RegFormat];
                Inventor.ChangeDefinition changeDefinitionObj =
                    changeDefinitions[changeDefinition];
                Inventor.ChangeProcessor changeProcessorObj =
                    changeDefinitionObj.CreateChangeProcessor();
                changeProcessorObj.Transact = false;

                SetBaseProcessor(changeProcessorObj);
                TranscriptExecute(changeProcessorObj);
            }
            finally
            {
                Detach();
            }
        }

        public void SetParentRequest(EdmChangeRequest req)
        {
            m_parentChangeRequest = req;
        }

        public void SetParentDefinition(EdmChangeDefinition def)
        {
            m_parentChangeDef = def;
        }

        public void SetBaseProcessor(Inventor.ChangeProcessor baseProcessor)
        {
            // Detach also clears the parent request and definition. When a processor is being
            // replaced, the parents have to be set again after this call.
            if (m_changeProcessor != null)
                Detach();

            m_changeProcessor = baseProcessor;
            m_changeProcessor.Transact = false;

            ChangeProcessorOnExecute del1 = new ChangeProcessorOnExecute(OnExecute);
            ChangeProcessorOnReadFromScript del2 = new ChangeProcessorOnReadFromScript(OnRead);
            ChangeProcessorOnWriteToScript del3 = new ChangeProcessorOnWriteToScript(OnWrite);
            ChangeProcessorOnTerminate del4 = new ChangeProcessorOnTerminate(OnTerminate);

            m_callBacks = new Delegate[] { del1, del2, del3, del4 }; // native code keeps them: they must live as long
            TranscriptCallBacks(m_changeProcessor, del1, del2, del3, del4 );
        }

        /// <summary>
        /// Always clears both parents. The processor reference is dropped only when one was
        /// attached, and m_callBacks is left as it is.
        /// </summary>
        public void Detach()
        {
            m_parentChangeRequest = null;
            m_parentChangeDef = null;
            if(null == m_changeProcessor)
            {
                return;
            }
            m_changeProcessor = null;
        }
        /// <summary>
        /// These signatures are the contract with the native wrapper. Write hands script data back
        /// as an IntPtr, and read receives its input the same way.
        /// </summary>
        public delegate void ChangeProcessorOnExecute( _Document Document, NameValueMap Context);
        public delegate IntPtr ChangeProcessorOnWriteToScript( _Document Document, NameValueMap context);
        public delegate void ChangeProcessorOnReadFromScript( _Document Document, IntPtr Inputs, NameValueMap Context);
        public delegate void ChangeProcessorOnTerminate();

        /// <summary>
        /// When transcripting support is off, this does nothing.
        /// </summary>
        protected void OnExecute(Inventor._Document doc, Inventor.NameValueMap context)
        {
            if (EdmAddInServer.kSupportTranscripting)
            {
                m_parentChangeRequest.OnExecute(doc, context);
            }
        }

        protected void OnRead(Inventor._Document doc, IntPtr inStr, Inventor.NameValueMap context)
        {
            if (EdmAddInServer.kSupportTranscripting)
            {
                m_parentChangeRequest.OnRead(doc, inStr, context);
            }
        }

        /// <summary>
        /// Unlike the other callbacks, this one is not gated by kSupportTranscripting.
        /// </summary>
        protected void OnTerminate()
        {
            // Terminate detaches this processor, which clears both parents: read them first.
            EdmChangeRequest request = m_parentChangeRequest;
            EdmChangeDefinition definition = m_parentChangeDef;
            request.Terminate();
			if(request.IsTranscriptReplay == true)
			{
				definition.TerminateReplay();
			}
		}

        /// <summary>
        /// With transcripting off, IntPtr.Zero is handed back to the native side.
        /// </summary>
        protected IntPtr  OnWrite(Inventor._Document doc, Inventor.NameValueMap context)
        {
            if (EdmAddInServer.kSupportTranscripting)
            {
                return m_parentChangeRequest.OnWrite(doc, context);
            }

            return IntPtr.Zero;
        }
    }
}
