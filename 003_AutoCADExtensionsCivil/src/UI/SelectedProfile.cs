/*
 * Looks up a profile's name by id within a transaction and stores it in ProfileName. A null id
 * leaves the previous name in place, initially empty.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectedProfile : ISelectedDbObject<Profile>
    {
        public string ProfileName { get; private set; } = string.Empty;

        public void UpdateFromObjectId(ObjectId<Profile> profileId)
        {
            if (!profileId.IsNull)
            {
                TransactionHelper.Wrap((ta) =>
                {
                    using (var profile = profileId.GetObject(ta))
                    {
                        // The using block disposes the opened profile as soon as its name is
                        // copied.
                        ProfileName = profile.Name;
                    }
                }, false, false);

            }

        }
    }
}
