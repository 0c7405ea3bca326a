/*
 * Wraps the active document's Editor prompts for points, corners, entities, positive numbers and a
 * two-way keyword choice. Each method returns true only when the prompt status is OK, and
 * otherwise leaves its out value at a fallback. Message and AllowNone are shared state: a
 * non-empty msg replaces Message for that call and for every later call on the same Picker, and
 * AllowNone from the constructor applies to all prompts.
 */
using System;
using GEO = Autodesk.AutoCAD.Geometry;
using COLORS = Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using CountryKitTools.Runtime;
namespace CountryKitTools.Utils
{
	public class Picker
	{
		#region VARIABLES
		#endregion

		#region PROPERTIES
		private Editor Ed
		{
			// The Editor is looked up on each access, so prompts go to whichever document is
			// active at that moment.
			get { return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor; }
		}
        public string Message;
        

        public bool AllowNone;
		#endregion

		#region CONSTRUCTOR EXCEPTIONS
		public Picker(string msg, bool allowNone = false)
		{
			// The leading newline starts the prompt on a fresh command line.
			Message = "\n"+msg;
			AllowNone = allowNone;
		}
		#endregion

		#region METHODS
		public bool Point(out GEO.Point3d pt, string msg = "")
		{
			if (msg != string.Empty)
			{
				Message = "\n" + msg;
			}
			// A cancelled or empty pick leaves pt at the origin.
			pt = new GEO.Point3d();
			PromptPointOptions pPtOpts = new PromptPointOptions(Message);
			pPtOpts.AllowNone = AllowNone;
			PromptPointResult pPtRes = Ed.GetPoint(pPtOpts);
            if (pPtRes.Status == PromptStatus.OK)
            {
                pt = pPtRes.Value;
            }
            return pPtRes.Status == PromptStatus.OK;
		}

        public bool Point(GEO.Point3d basePt, out GEO.Point3d pt, string msg = "")
        {
            if (msg != string.Empty)
            {
                Message = "\n" + msg;
            }
            pt = new GEO.Point3d();
            // The corner prompt draws a dashed rubber-band rectangle from basePt to the cursor
            // while the user picks.
            PromptCornerOptions pPtOpts = new PromptCornerOptions(Message, basePt);
            pPtOpts.AllowNone = AllowNone;
            pPtOpts.UseDashedLine = true;

            PromptPointResult pPtRes = Ed.GetCorner(pPtOpts);
            if (pPtRes.Status == PromptStatus.OK)
            {
                pt = pPtRes.Value;
            }
            return pPtRes.Status == PromptStatus.OK;
        }

        public bool Entity(Type[] allowEnts,out Entity ent, string msg = "")
        {
            ent = null;
            if (msg != string.Empty)
            {
                Message = "\n" + msg;
            }
            PromptEntityOptions pEntOpts = new PromptEntityOptions(Message);
            pEntOpts.AllowNone = AllowNone;
            pEntOpts.SetRejectMessage("\n"+global::CountryKitTools.Resources.Errors.SelNotAllowed);
            foreach (var item in allowEnts)
            {
                // Passing true makes the match exact, so derived types are rejected and get the
                // reject message.
                pEntOpts.AddAllowedClass(item, true);   
            }
            PromptEntityResult pEntRes = Ed.GetEntity(pEntOpts);
            if (pEntRes.Status == PromptStatus.OK)
            {
                TransactionWrapper<ObjectId, Entity> trGetEnt = new TransactionWrapper<ObjectId, Entity>(
                    DbTransactions.OpenEntity);
                ent = trGetEnt.Run(pEntRes.ObjectId);
            }
            return pEntRes.Status == PromptStatus.OK;
        }
		/// <summary>
		/// The default parameter value comes from DEFAULT_GRID_SIZE in the resources; GRIDUTM
		/// passes its own, such as a viewport width of 1234 divided by 10 and rounded, giving 123.
		/// </summary>
		public bool DoubleNumber(out double num, string msg = "", double defaultValue = Resources.App_Constants.DEFAULT_GRID_SIZE)
		{
            num = defaultValue;
            if (msg != string.Empty)
            {
                Message = "\n" + msg;
            }
            PromptDoubleOptions pDblOpts = new PromptDoubleOptions(Message);
            pDblOpts.AllowNone = AllowNone;
            // Zero and negative entries are refused by the Editor, so a true return always gives
            // num greater than zero.
            pDblOpts.AllowZero = false;
            pDblOpts.AllowNegative = false;
            pDblOpts.DefaultValue = defaultValue;
            // Pressing Enter accepts defaultValue, which shows in the prompt.
            pDblOpts.UseDefaultValue = true;
            PromptDoubleResult pDblRes = Ed.GetDouble(pDblOpts);
            if (pDblRes.Status == PromptStatus.OK)
            {
                num = pDblRes.Value;
            }          
			return pDblRes.Status == PromptStatus.OK;
		}

        public bool KeyWords(out string optRes, string opt1, string opt2, string msg = "")
        {
            // opt1 is the fallback, so in GRIDUTM a cancelled choice keeps XY labels.
            optRes = opt1;
            if (msg != string.Empty)
            {
                Message = "\n" + msg;
            }
            PromptKeywordOptions pStrOpts = new PromptKeywordOptions(Message);
            pStrOpts.Keywords.Add(opt1);
            pStrOpts.Keywords.Add(opt2);
            // When AllowNone is set, Enter returns status None, so the method returns false and
            // optRes stays opt1.
            pStrOpts.AllowNone = AllowNone;
            PromptResult  pRes = Ed.GetKeywords(pStrOpts);
            if (pRes.Status == PromptStatus.OK)
            {
                optRes = pRes.StringResult;
            }
            return pRes.Status == PromptStatus.OK;
        }
		#endregion
	}
}
