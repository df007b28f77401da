/*
 * Runs a set of layer commands on AutoCAD's active document. They move selected entities to the
 * current layer, turn on or thaw every layer, lock or unlock the layer of a picked entity, and
 * move a selection to a layer chosen by picking, by the current layer or by typed name. Each
 * public method prompts through the editor, opens a transaction on the active database, changes
 * layer table records or entity layer properties, commits and writes a localized message. The
 * LayerCommand given to the constructor decides which branch ON_THWEntity and LCK_ULKEntity take.
 * MCH_SelectEntity passes its selection to mchLayer and gets a typed name from mchCmdLine or from
 * a dialog on the utility object.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using TransactionManager = Autodesk.AutoCAD.DatabaseServices.TransactionManager;

namespace Autodesk.AutoCAD.LayerTools
{
	internal class CurOnThwLckUlkMch
	{
		/// <summary>
		/// Set by CURSelecEntity on a successful selection; cleared to null on Cancel, None and
		/// Error, but left as it was on Keyword.
		/// </summary>
		private SelectionSet m_sset;
		private Editor m_ed;
		/// <summary>
		/// Read once from LayerUtilities.RegenPending in the constructor, so later changes to that
		/// value are not seen by the thaw branch that passes it to RegenLayers.
		/// </summary>
		private int m_regenPending;
		private int m_regenRequired;
		/// <summary>
		/// Scratch list used only inside the LAYTHW branch; it is filled, handed to RegenLayers and
		/// cleared in the same call.
		/// </summary>
		private ArrayList m_modifiedLayers = new ArrayList();
		private LayerCommand m_command;
		/// <summary>
		/// Holds the last entity picked in LCK_ULKEntity; it is overwritten on each successful
		/// pick.
		/// </summary>
		private ObjectId m_ObjId = new ObjectId();
		/// <summary>
		/// Within this class it is only ever cleared, when the first MCH_SelectEntity selection is
		/// canceled.
		/// </summary>
		private ArrayList m_arrLayerOffList = new ArrayList();
		private LayerToolsUtils util;

		public CurOnThwLckUlkMch(LayerCommand command)
		{
			m_command = command;
			// The editor is captured from the document active at construction, while the methods
			// below look up the database and some editors from the active document on every call.
			m_ed = Application.DocumentManager.MdiActiveDocument.Editor;
			m_regenPending	= LayerUtilities.RegenPending;
			m_regenRequired = 1;
			util = new LayerToolsUtils(command);
		}

		/// <summary>
		/// Moves every selected entity onto the layer named by CLAYER. Returns true for any OK
		/// selection, even when the change fails and only an error message is written, and false
		/// for every other prompt status.
		/// </summary>
		public bool CURSelecEntity()
		{
			PromptSelectionOptions prSelecOpts = new PromptSelectionOptions();
			prSelecOpts.MessageForAdding = "\n" +  LocalResources.GetString("IDS_CUR_MAIN_PROMPT");
			// These options keep objects on locked layers, objects outside the current space and
			// the paper space viewport out of the selection, so the loop below never sees them.
			prSelecOpts.RejectObjectsFromNonCurrentSpace = true;
			prSelecOpts.RejectObjectsOnLockedLayers	= true;
			prSelecOpts.RejectPaperspaceViewport	= true;

			PromptSelectionResult prRes = null;
			// An exception from the selection prompt is reported as nothing selected instead of
			// being passed up.
			try{
                prRes = m_ed.GetSelection(prSelecOpts);
			}
			catch{
				m_ed.WriteMessage("\n" +  LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
				return false;
			}
			if (prRes.Status == PromptStatus.OK)
			{
				// prRes.Value is a seleset object
				// lets get the selection set
				m_sset = (SelectionSet)prRes.Value;
				// CLAYER is read once before the loop, so every entity gets the same name; with
				// three entities and CLAYER "0", all three are set to "0" and the message shows 3
				// and "0".
				string curLayerName = Application.GetSystemVariable("CLAYER").ToString();
				ObjectId[] ids = m_sset.GetObjectIds();

                Database db = Application.DocumentManager.MdiActiveDocument.Database;
                TransactionManager tm = db.TransactionManager;
                using (Transaction trans = tm.StartTransaction())
                {
                    try
                    {
                        foreach (ObjectId id in ids)
                        {
                            // Opened with openErased true, so an erased id in the set does not
                            // throw at this step.
                            Entity ent = (Entity)tm.GetObject(id, OpenMode.ForRead, true);
                            LayerTableRecord layer = (LayerTableRecord)trans.GetObject(ent.LayerId, OpenMode.ForWrite, false);
                            // The entity is opened again, for write, through the transaction
                            // manager inside the same transaction before its Layer is changed.
                            Entity ent2 = (Entity)tm.GetObject(id, OpenMode.ForWrite, true);
                            ent2.Layer = curLayerName;
                        }
                        // Commit comes before the messages, so they appear only after success; an
                        // exception in the loop skips the commit and disposing the transaction
                        // drops all layer changes.
                        trans.Commit();

                        // More than one entity uses the plural message with count and layer name,
                        // exactly one uses the singular message, and zero writes nothing.
                        if (m_sset.Count > 1)
                        {
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_CUR_LAST_PROMPT1"),
                                m_sset.Count, curLayerName);
                        }
                        else if (m_sset.Count == 1)
                        {
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_CUR_LAST_PROMPT2"), curLayerName);
                        }
                    }
                    catch
                    {
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                    }
                }

                return true;
			}
			else if (prRes.Status == PromptStatus.Cancel)
			{
				m_sset = null;
				return false;
			}
			else if (prRes.Status == PromptStatus.None)
			{
				m_sset = null;
				return false;
			}
			else if (prRes.Status == PromptStatus.Keyword)
				return false;
			else if (prRes.Status == PromptStatus.Error)
			{
				m_sset = null;
				return false;
			}
			return false;
		}

		/// <summary>
		/// Acts on every record in the layer table without prompting. LAYON turns layers on, LAYTHW
		/// thaws them; for any other command it commits without changes and still returns true.
		/// </summary>
		public bool ON_THWEntity()
		{
			Autodesk.AutoCAD.EditorInput.Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
			Database db = Application.DocumentManager.MdiActiveDocument.Database;
			TransactionManager tm = db.TransactionManager;
			using (Transaction trans = tm.StartTransaction())
            {
                try
                {
                    LayerTable lyrtbl = (LayerTable)trans.GetObject(db.LayerTableId, OpenMode.ForRead, false);
                    if (m_command == LayerCommand.LAYON)
                    {
                        foreach (ObjectId lyrObjId in lyrtbl)
                        {
                            LayerTableRecord lyrTblRcord = (LayerTableRecord)trans.GetObject(lyrObjId, OpenMode.ForWrite, false);
                            // Every layer is turned on, but a frozen layer stays hidden, so its
                            // name is reported with a warning.
                            lyrTblRcord.IsOff = false;
                            if (lyrTblRcord.IsFrozen)
                                m_ed.WriteMessage("\n" +  LocalResources.GetString("IDS_OFF_WILLNOTDISPLAY"), lyrTblRcord.Name);
                        }
                        ed.WriteMessage("\n" + LocalResources.GetString("IDS_ON_ALL_TURNED_ON"));
                    }
                    else if (m_command == LayerCommand.LAYTHW)
                    {
                        foreach (ObjectId lyrObjId in lyrtbl)
                        {
                            LayerTableRecord lyrTblRcord = (LayerTableRecord)trans.GetObject(lyrObjId, OpenMode.ForWrite, false);
                            // CLAYER is read again for each record, and the record whose name
                            // matches it is left as it is, so only the other layers are thawed.
                            if (Application.GetSystemVariable("CLAYER").ToString().CompareTo(lyrTblRcord.Name) != 0)
                                lyrTblRcord.IsFrozen = false;
                        }
                        // The ids of all layers, not only those that changed, are collected and
                        // regenerated together; the list is cleared afterwards so the next call
                        // starts empty.
                        foreach (ObjectId lyrObjId in lyrtbl)
                            m_modifiedLayers.Add(lyrObjId);

                        LayerUtilities.RegenLayers((ObjectId[])m_modifiedLayers.ToArray(typeof(ObjectId)), m_regenPending, m_regenRequired);
                        m_modifiedLayers.Clear();
                        ed.WriteMessage("\n" + LocalResources.GetString("IDS_THW_ALL_THAWED"));
                    }

                    // Commit comes after RegenLayers and the message, so a failure in either lands
                    // in the catch below and the thaw is not committed.
                    trans.Commit();
                    return true;
                }
                catch
                {
                    // On any exception the using block disposes the uncommitted transaction, so no
                    // layer state is changed and false is returned.
                    ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                    return false;
                }
            }
        }

		/// <summary>
		/// Prompts for one entity and locks (LAYLCK) or unlocks (LAYULK) its layer. It keeps
		/// prompting after an exception or an empty reply, returns true after a pick and false on
		/// any other status.
		/// </summary>
		public bool LCK_ULKEntity()
		{
			PromptEntityResult prRes = null;
			string msg;
			if (m_command == LayerCommand.LAYLCK) 
			{//Lock operation
				msg = "\n" +  LocalResources.GetString("IDS_LCK_PROMPT");
			}
			else 
			{//Unlock operation
				msg = "\n" +  LocalResources.GetString("IDS_ULK_PROMPT");
			}

			PromptEntityOptions prEntOpts = new PromptEntityOptions(msg);
			// Picking on locked layers must be allowed, or the unlock command could never select
			// its target; AllowNone lets Enter return None, which reprompts below.
			prEntOpts.AllowObjectOnLockedLayer = true;
			prEntOpts.AllowNone		= true;

			while (true)
			{
                try
                {
                    prRes = m_ed.GetEntity(prEntOpts);
                }
                catch
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                    // An exception from the pick prompt writes a message and loops back to prompt
                    // again, not to return.
                    continue;
                }

                if (prRes.Status == PromptStatus.OK)
                {
                    m_ObjId = prRes.ObjectId;
                    Database db = Application.DocumentManager.MdiActiveDocument.Database;
                    TransactionManager tm = db.TransactionManager;
                    using (Transaction trans = tm.StartTransaction())
                    {
                        Entity ent = (Entity)tm.GetObject(m_ObjId, OpenMode.ForRead, true);
                        LayerTable lyrtbl = (LayerTable)trans.GetObject(db.LayerTableId, OpenMode.ForRead, false);
                        // The layer is found by scanning the whole table and comparing each record
                        // name with ent.Layer through string.CompareTo, so a match depends on that
                        // culture-sensitive comparison.
                        foreach (ObjectId lyrObjId in lyrtbl)
                        {
                            LayerTableRecord lyrTblRcord = (LayerTableRecord)trans.GetObject(lyrObjId, OpenMode.ForWrite, false);
                            if (ent.Layer.CompareTo(lyrTblRcord.Name) == 0)
                            {
                                if (m_command == LayerCommand.LAYLCK)
                                {
                                    // Locking an already locked layer or unlocking an unlocked one
                                    // only writes a message; the transaction is still committed
                                    // and true is returned.
                                    if (lyrTblRcord.IsLocked)
                                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LCK_ALREADY_LOCKED"), lyrTblRcord.Name);
                                    else
                                    {
                                        lyrTblRcord.IsLocked = true;
                                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LCK_RETURN_PROMPT"), lyrTblRcord.Name);
                                    }
                                }
                                else if (m_command == LayerCommand.LAYULK)
                                {
                                    if (!lyrTblRcord.IsLocked)
                                    {
                                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_ULK_ALREADY_UNLOCKED"), lyrTblRcord.Name);
                                    }
                                    else
                                    {
                                        lyrTblRcord.IsLocked = false;
                                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_ULK_RETURN_PROMPT"), lyrTblRcord.Name);
                                    }
                                }
                            }
                        }
                        trans.Commit();
                    }
                    return true;
                }
                // Enter without a pick reprompts; Cancel, Error or a keyword leave the loop and
                // return false.
                if (prRes.Status == PromptStatus.None)
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                    continue;
                }
                break;
            }
            return false;
        }

		/// <summary>
		/// Two-step command: first the objects to move, then the destination layer, chosen by
		/// picking an object, by pressing Enter to use the current layer, or by a keyword that
		/// leads to a typed name or dialog.
		/// </summary>
		public bool MCH_SelectEntity(bool bDialogVersion) 
		{
			m_ed.WriteMessage("\n" +  LocalResources.GetString("IDS_MCH_MESSAGE"));		
			PromptSelectionOptions prSelecOpts	= new PromptSelectionOptions();
			// Objects on locked layers are rejected here, but the destination pick below allows
			// them, so a locked layer can still be the target.
			prSelecOpts.RejectObjectsOnLockedLayers    = true;        
			prSelecOpts.RejectObjectsFromNonCurrentSpace = true;
			prSelecOpts.RejectPaperspaceViewport = true;

			PromptSelectionResult prRes = null;			
			try{
                prRes = m_ed.GetSelection(prSelecOpts);
			}
			catch {
				m_ed.WriteMessage("\n" +  LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
				return false;
			}
	
			if (prRes.Status == PromptStatus.OK)
			{
                ObjectId[] ids     = prRes.Value.GetObjectIds();
                Database db        = Application.DocumentManager.MdiActiveDocument.Database;
                TransactionManager tm = db.TransactionManager;
                PromptEntityResult prSelectResult = null;
                string prStr = "\n" + string.Format(LocalResources.GetString("IDS_MCH_PROMPT"));
                // "Type-it" and "Name" are the keywords of the destination prompt; its keyword
                // enumerator and "Type-it" are passed to util.hidePrompt before the first prompt.
                PromptEntityOptions prEntOpts = new PromptEntityOptions(prStr, "Type-it Name");
                prEntOpts.AllowNone = true;
                prEntOpts.AllowObjectOnLockedLayer = true;
                IEnumerator itr = prEntOpts.Keywords.GetEnumerator();
                util.hidePrompt(itr,"Type-it");
                // Every branch returns except Enter followed by a negative answer to the
                // current-layer question, which prompts for the destination again.
                do
                {
                    try
                    {
                        prSelectResult = m_ed.GetEntity(prEntOpts);
                    }
                    catch
                    {
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                        return false;
                    }
                    if (prSelectResult.Status == PromptStatus.OK)
                    {
                        ObjectId id = prSelectResult.ObjectId;
                        // This outer transaction only reads the picked entity; mchLayer opens and
                        // commits its own transaction inside it, and the outer one is committed
                        // even after the catch.
                        using (Transaction trans = tm.StartTransaction())
                        {
                            try
                            {
                                Entity ent = (Entity)trans.GetObject(id, OpenMode.ForRead);
                                string layName = ent.Layer;

                                mchLayer(ids, layName);
                            }
                            catch
                            {
                                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                            }

                            trans.Commit();
                        }
                        return true;
                    }
                    else if (prSelectResult.Status == PromptStatus.None)
                    {
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                        string str = "\n" + string.Format(LocalResources.GetString("IDS_MCH_USE_CURRENT_RES"));
                        // A true response from util.getUserResponse moves the selection to the
                        // layer named by CLAYER; otherwise the loop reprompts.
                        if (util.getUserResponse(str, 1) == true)
                        {
                            string layName = Application.GetSystemVariable("CLAYER").ToString();
                            mchLayer(ids, layName);
                            return true;
                        }
                    }
                    else if (prSelectResult.Status == PromptStatus.Keyword)
                    {
                        // Only "Name" and "Type-it" lead to name entry; any other keyword returns
                        // true without moving anything.
                        if (prSelectResult.StringResult.CompareTo("Name") == 0 ||
                            prSelectResult.StringResult.CompareTo("Type-it") == 0)
                        {
                            string LayerName = null;
                            // The command-line prompt is used when no dialog was requested or the
                            // editor is in command-line mode; otherwise the first string returned
                            // by the dialog is the name, and an empty result cancels.
                            if (!bDialogVersion || m_ed.UseCommandLineInterface)
                            {
                                LayerName = mchCmdLine();
                            }
                            else
                            {
                                StringCollection strCol = util.mch_delDialog();
                                if (strCol.Count > 0)
                                    LayerName = strCol[0];
                                else
                                    return false; //Cancel command
                            }
                            // An empty or null name, which mchCmdLine returns on cancel or
                            // failure, ends the command with false and no change.
                            if (!string.IsNullOrEmpty(LayerName))
                            {
                                mchLayer(ids, LayerName);
                                return true;
                            }
                            else
                                return false;
                        }
                        else
                            return true;
                    }
                    else
                        return false;
                }
                while (true);
            }
            else if (prRes.Status == PromptStatus.Cancel)
            {
                // Canceling the first selection empties m_arrLayerOffList before returning false.
                m_arrLayerOffList.Clear(); ; //cancelliiing command, make array empty
                return false;
            }
            else
                return false;
        }

        /// <summary>
        /// Sets the layer of every id to layName in one transaction and reports the count. With one
        /// id it writes the single-object message; with four it writes the plural message with 4.
        /// When layName equals CLAYER a note about the current layer is appended.
        /// </summary>
        private void mchLayer(ObjectId[] ObjIds, string layName)
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            TransactionManager tm = db.TransactionManager;
            using (Transaction trans = tm.StartTransaction())
            {
                try
                {
                    int ix = 0;
                    foreach (ObjectId id in ObjIds)
                    {
                        // Any exception while opening or changing an entity goes to the catch, so
                        // no entity is moved and no result message is written.
                        Entity ent = (Entity)trans.GetObject(id, OpenMode.ForWrite);
                        ent.Layer = layName;
                        // ix counts the entities changed, and the count is used only after the
                        // commit succeeds.
                        ix++;
                    }
                    trans.Commit();
                    string curLayer = Application.GetSystemVariable("CLAYER").ToString();
                    string str = "\n";
                    if (ix == 1)
                        str += string.Format(LocalResources.GetString("IDS_MCH_RESULT_ONE"), layName);
                    else
                        str += string.Format(LocalResources.GetString("IDS_MCH_RESULT"), ix, layName);
                    if (layName.CompareTo(curLayer) == 0)
                        str += " " + LocalResources.GetString("IDS_MCH_RESULT_CURRENT");
                    m_ed.WriteMessage(str);
                }
                catch
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                }
            }
        }

        /// <summary>
        /// Prompts for a destination layer name and returns it, or an empty string when the user
        /// enters nothing, declines to create a missing layer, or an exception occurs.
        /// </summary>
        private string mchCmdLine()
        {
            PromptStringOptions prStrOpts = new PromptStringOptions("\n" +
                LocalResources.GetString("IDS_MCH_DES_LAYER"));
            prStrOpts.AllowSpaces = true;

            try
            {
                PromptResult prRes;
                // Setting Name on this unsaved record checks the typed text, because invalid
                // characters make the setter throw and the prompt repeats; the same record is the
                // one added later if the user agrees to create the layer.
                LayerTableRecord testLyr = new LayerTableRecord();
                while (true)
                {
                    prRes = m_ed.GetString(prStrOpts);
                    // An empty reply is taken as cancel and returned as an empty string.
                    if (prRes.StringResult.CompareTo("") == 0) //User is canceling with an empty text
                        return "";
                    else
                    {
                        try
                        {//Only test to see if layer name has invalid characters
                            testLyr.Name = prRes.StringResult;
                            break;
                        }
                        catch (System.Exception)
                        {
                            m_ed.WriteMessage(LocalResources.GetString("IDS_COPYTOLAYER_INVALIDCHARS"));
                        }
                    }
                }
                Database db = Application.DocumentManager.MdiActiveDocument.Database;
                TransactionManager tm = db.TransactionManager;
                using (Transaction trans = tm.StartTransaction())
                {
                    LayerTable ltbl = (LayerTable)trans.GetObject(db.LayerTableId, OpenMode.ForWrite, false);
                    // An existing layer name is returned as typed, and the transaction is
                    // committed with no changes.
                    if (ltbl.Has(prRes.StringResult))
                    {
                        trans.Commit();
                        return prRes.StringResult;
                    }
                    else
                    {//layer does not exist, presenting a dialog to allow creation of a the layer as in 2002
                        string msg = "\n" + string.Format(LocalResources.GetString("IDS_MCH_LAYER_DNEXISTS"));
                        // When the user agrees, the validated record is added to the layer table
                        // and registered with the transaction before committing, so the returned
                        // name now exists.
                        if (util.getUserResponse(msg, 1) == true)
                        {
                            LayerTable lt = trans.GetObject(db.LayerTableId, OpenMode.ForWrite) as LayerTable;
                            lt.Add(testLyr);
                            trans.AddNewlyCreatedDBObject(testLyr, true);
                            trans.Commit();
                            return prRes.StringResult;
                        }
                        else
                        {
                            trans.Commit();
                            return "";
                        }
                    }
                }
            }
            catch
            {
                // Any exception from the prompts or the table access returns an empty string,
                // which MCH_SelectEntity treats as a cancel.
                return "";
            }
        }
    }
}
