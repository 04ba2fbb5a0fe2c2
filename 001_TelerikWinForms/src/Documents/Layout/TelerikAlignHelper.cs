/*
 * Mirrors a ContentAlignment horizontally for right-to-left layout by swapping left and right
 * within the same row.
 */
using System.Drawing;

namespace Telerik.WinForms.Documents.Layout
{
    public class TelerikAlignHelper
    {
		static TelerikAlignHelper()
		{
		}

		public static ContentAlignment RtlTranslateContent(ContentAlignment align)
		{
			ContentAlignment[][] alignArrays =
			{
				new ContentAlignment[2] { ContentAlignment.TopLeft, ContentAlignment.TopRight },
				new ContentAlignment[2] { ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight },
				new ContentAlignment[2] { ContentAlignment.BottomLeft, ContentAlignment.BottomRight }
			};
			// Each row pairs a left alignment with its right counterpart, so TopLeft gives
			// TopRight and MiddleRight gives MiddleLeft. Center alignments match no row and come
			// back unchanged.
			for (int i = 0; i < 3; i++)
			{
				if (alignArrays[i][0] == align)
					return alignArrays[i][1];

				if (alignArrays[i][1] == align)
					return alignArrays[i][0];
			}

			return align;
		}
    }
}
