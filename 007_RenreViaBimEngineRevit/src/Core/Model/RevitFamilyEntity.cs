/*
 * Pairs a Revit Family with a string id and exposes the family's integer element ids:
 * GetAllFamilySymbols collects the ids of its symbols, and GetFamilyId returns the family's own
 * id.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// Revit Family实体类
    /// </summary>
    public class RevitFamilyEntity
    {
        /// <summary>
        /// Family Info
        /// </summary>
        public Family FamilyInfo { get; set; }

        /// <summary>
        /// hwFamilyGuid
        /// </summary>
        public string HwFamilyGuid { get; set; }

        /// <summary>
        /// 获取所有的FamilySymbol的Id
        /// </summary>
        public List<int> GetAllFamilySymbols()
        {
            if(FamilyInfo == null)
            {
                // A missing family yields null rather than an empty list, so callers must tell
                // null apart from a family that has no symbols.
                return null;
            }

            List<int> familyIds = new List<int>();
            ISet<ElementId> symbols = FamilyInfo.GetFamilySymbolIds();
            if (symbols != null)
            {
                foreach (ElementId elementId in symbols)
                {
                    familyIds.Add(elementId.IntegerValue);
                }
            }

            return familyIds;
        }

        /// <summary>
        /// get element id
        /// </summary>
        public int? GetFamilyId()
        {
            // Null here means no family is set.
            return FamilyInfo == null ? null : (int?)FamilyInfo.Id.IntegerValue;
        }
    }
}
