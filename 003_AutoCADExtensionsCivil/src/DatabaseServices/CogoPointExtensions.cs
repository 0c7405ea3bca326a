using System;
using System.Collections.Generic;
using System.Linq;
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public static class CogoPointExtensions
    {
        /// <summary>
        /// Gets all the CogoPoints from the <see cref="CivilDocument"/>.
        /// </summary>
        /// <returns>List of <see cref="CogoPoint"/> that is in the <paramref name="civilDoc"/>,
        /// if the dwg does not contain any CogoPoint the list should be empty.</returns>
        public static IEnumerable<CogoPoint> GetAllCogoPointsFromDwg(this CivilDocument civilDoc)
        {
            TransactionHelper.Check(nameof(GetAllCogoPointsFromDwg));
            return civilDoc.CogoPoints.Select(id => (CogoPoint) id.GetObject(OpenMode.ForRead));
        }

        public static CogoPoint ContainsCogoPtWithLoc(this CivilDocument civilDoc, Point3d location)
        {
            TransactionHelper.Check(nameof(ContainsCogoPtWithLoc));
            return civilDoc.GetAllCogoPointsFromDwg().FirstOrDefault(cogoPt => cogoPt.Location == location);
        }

        public static CogoPoint ContainsCogoPtWithName(this CivilDocument civilDoc, string name)
        {
            TransactionHelper.Check(nameof(ContainsCogoPtWithName));
            return civilDoc.GetAllCogoPointsFromDwg().FirstOrDefault(cogoPt => cogoPt.PointName == name);
        }

        public static CogoPoint ContainsCogoPtWithNr(this CivilDocument civilDoc, UInt32 ptNumber)
        {
            TransactionHelper.Check(nameof(ContainsCogoPtWithNr));
            return civilDoc.GetAllCogoPointsFromDwg().FirstOrDefault(cogoPt => cogoPt.PointNumber == ptNumber);
        }





        /// <summary>
        /// Gets the all cogo points collected for the <see cref="PointGroup"/>.
        /// </summary>
        /// <returns>Returns a list of <see cref="CogoPoint"/> that are contained in the <paramref name="pointGroup"/>,
        /// if there are no CogoPoints in the returned list is an empty list.</returns>
        public static List<ObjectId<CogoPoint>> GetAllCogoPoints(this PointGroup pointGroup)
        {
            TransactionHelper.Check(nameof(GetAllCogoPoints));
            return pointGroup.GetAllCogoPoints(CivilApplication.ActiveDocument);
        }
        /// <summary>
        /// Gets the all cogo points collected for the <see cref="PointGroup"/>.
        /// </summary>
        /// <returns>Returns a list of <see cref="CogoPoint"/> that are contained in the <paramref name="pointGroup"/>,
        /// if there are no CogoPoints in the returned list is an empty list.</returns>
        public static List<ObjectId<CogoPoint>> GetAllCogoPoints(this PointGroup pointGroup, CivilDocument civilDoc)
        {
            return TransactionHelper.Wrap(_ =>
            {
                var points = civilDoc.GetAllCogoPointsFromDwg();
                var cogoPoints = new List<ObjectId<CogoPoint>>();

                foreach (var pointNumber in pointGroup.GetPointNumbers())
                    cogoPoints.Add((ObjectId<CogoPoint>) points.FirstOrDefault(cogo => cogo.PointNumber == pointNumber).ObjectId);

                return cogoPoints;
            });
        }

        public static IEnumerable<ObjectId<CogoPoint>> GetAllPointIds(this CivilDocument civilDoc) =>
            civilDoc.GetAllPointIds().Cast<ObjectId>().Select(oId => new ObjectId<CogoPoint>(oId));

        public static string GetNameByCogoPoint(this CivilDocument civilDoc, Point3d location)
        {
            return TransactionHelper.Wrap(_ =>
            {
                return civilDoc.ContainsCogoPtWithLoc(location)?.PointNumber.ToString();
            });
        }
    }
}
