namespace Dvere
{
    using Autodesk.Revit.Attributes;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.UI;

    /// <summary>
    /// Failure preprocessor which removes group atom violation warnings
    /// </summary>
    public class clsWallInfoFailure : IFailuresPreprocessor
    {
        /// <summary>
        /// Preprocessor for failure removal
        /// </summary>
        /// <param name="failuresAccessor"></param>
        /// <returns></returns>
        public FailureProcessingResult PreprocessFailures(FailuresAccessor failuresAccessor)
        {
            // foreach all failues
            foreach (FailureMessageAccessor failure in failuresAccessor.GetFailureMessages())
            {
                // failure id
                FailureDefinitionId id = failure.GetFailureDefinitionId();


                // remove this failure
                if (id == BuiltInFailures.GroupFailures.AtomViolationWhenOnePlaceInstance)
                    failuresAccessor.DeleteWarning(failure);
            }

            // After deleting the group warnings, this result lets Revit go on and commit the
            // transaction.
            return FailureProcessingResult.Continue;
        }
    }
}
