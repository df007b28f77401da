using System;
using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    internal class EdmChangeRequest
    {
        protected EdmChangeProcessor m_changeProcessor;
        protected bool m_bTranscriptReplay;

        public bool IsTranscriptReplay
        {
            get { return m_bTranscriptReplay; } 
            set { m_bTranscriptReplay = value; }
        }
        // Queues up a change with the change processor object.
        // There is no data that needs to be stored into the object as all the data inside the dialog
        // can be retrived by querying the add-in itself.
        public void Execute(EdmChangeDefinition changeDefinition, ChangeProcessor changeProcessorObj)
        {
            m_changeProcessor = new EdmChangeProcessor();

            //Place a reference to us on the change processor object so we can call into derived request.
            m_changeProcessor.SetParentRequest(this);
            m_changeProcessor.SetParentDefinition(changeDefinition);
            m_changeProcessor.Connect(changeProcessorObj);           
        }

        public void Execute(Inventor.Application appl, string changeDefiniton, _Document doc)
        {
            m_changeProcessor = new EdmChangeProcessor();

            //Place a reference to us on the change processor object so we can call into derived request.
            m_changeProcessor.SetParentRequest(this);
            m_changeProcessor.Connect(appl, changeDefiniton, doc);
        }

        public bool Terminate()
        {
            // Destroy the change processor
            if (m_changeProcessor != null)
            {
                m_changeProcessor.Detach();
                m_changeProcessor = null;
            }
            return true;
        }
        
        // This gets called by  a change processor object during a replay notification request,
        // This allows us to do custom code if we require any.
        public virtual void OnExecute(_Document doc, NameValueMap Context)
        {
        }

        // Invoked as part of the transcript playback if there was any previously serialized data.
        public virtual void OnRead(_Document doc, IntPtr inStr, NameValueMap Context)
        {
        }

        // Invoked as part of the recording transaction. The request has the option of serializing data, if required
        public virtual IntPtr OnWrite(_Document doc, NameValueMap Context)
        {
            IntPtr RetStr = new IntPtr(0);
            return RetStr;
        }
    }
}
