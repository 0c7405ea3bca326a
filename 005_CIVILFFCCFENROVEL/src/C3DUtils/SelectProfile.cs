/*
 * Lets the user choose one of an alignment's profiles by name, and reopens a profile by its id.
 * GetId reads the alignment's profile ids and collects their names in the same order. It then
 * shows frmProfiles with a shared SelectedItem and maps the index left in that object back to an
 * id. Get opens a profile for read in a transaction that is committed before the profile is
 * returned.
 */
using System.Collections.Generic;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.Civil.DatabaseServices;

using CIVIL_FFCC_FENROVEL.Forms;


namespace CIVIL_FFCC_FENROVEL.C3DUtils
{
    public class SelectProfile
    {
        /// <summary>
        /// Returns ObjectId.Null when the alignment has no profiles or the dialog leaves Index at
        /// -1; despite the nullable return type, the result is never null.
        /// </summary>
        public static ObjectId? GetId(ObjectId alignId)
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;

            ObjectId profileId = ObjectId.Null;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                Alignment align = tr.GetObject(alignId, OpenMode.ForRead) as Alignment;

                ObjectIdCollection profilesCollection = align.GetProfileIds();

                if (profilesCollection != null && profilesCollection.Count > 0)
                {
                    List<string> profileNames = new List<string>();
                    using (Transaction tr2 = db.TransactionManager.StartTransaction())
                    {
                        foreach (ObjectId objId in profilesCollection)
                        {
                            Profile profile = tr2.GetObject(objId, OpenMode.ForRead) as Profile;

                            // Names are added in collection order, so a position in this list is
                            // also an index into profilesCollection.
                            profileNames.Add(profile.Name);
                        }
                        tr2.Commit();
                    }
                    
                    // Index starts at 0, so unless the dialog writes another value, the first
                    // profile is chosen.
                    SelectedItem selectedItem = new SelectedItem();
                    frmProfiles frm = new frmProfiles(profileNames, selectedItem);

                    frm.ShowDialog();


                    if (selectedItem.Index != -1)
                    {
                        profileId = profilesCollection[selectedItem.Index];
                    }

                }
                tr.Commit();
            }

            return (profileId);
        }
        public static Profile Get(ObjectId profileId)
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            Profile profile = null;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                profile = tr.GetObject(profileId, OpenMode.ForRead) as Profile;

                tr.Commit();
            }

            return (profile);
        }
    }
}
