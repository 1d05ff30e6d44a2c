/*
 * Holds one Shift JIS encoding shared as a static default.
 */
using System.Text;

namespace MELVALOR.Net
{
	internal class Const
	{
		public static System.Text.Encoding DefaultEncoding = System.Text.Encoding.GetEncoding("sjis");
	}
}
