/*
 * Returns the smaller or larger of two values using Visual Basic late-bound comparison; on a tie
 * Minimum returns n1 and Maximum returns n2, so Minimum(3, 5) gives 3.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace OneNoteHelper
{
    public class CMath
    {
        public CMath()
        {
        }
        public static object Minimum(object n1, object n2)
        {
            return Operators.ConditionalCompareObjectGreater(n1, n2, false) ? n2 : n1;
        }
        public static object Maximum(object n1, object n2)
        {
            return Operators.ConditionalCompareObjectGreater(n1, n2, false) ? n1 : n2;
        }
    }
}
