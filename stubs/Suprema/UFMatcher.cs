// Stand-in for the fingerprint engine's matcher, which no registry serves. Written from the
// forms' calls: it compares the block ridge directions that UFExtractor writes.
namespace Suprema
{
	using System;

	public enum UFM_STATUS
	{
		UFM_OK,
		UFM_ERR_INVALID_TEMPLATE
	}

	public class UFMatcher
	{
		// Two blocks agree when their ridge directions differ by at most this many degrees.
		private const int MAX_ANGLE = 15;

		public int SecurityLevel { get; set; }
		public bool UseSIF { get; set; }

		/// <summary>
		/// Scores the share of blocks, among those that hold ridges in either template, whose
		/// directions agree in both, from 0 to 100; it matches from 40 + 8 x SecurityLevel.
		/// </summary>
		public UFM_STATUS Verify(byte[] template1, int size1, byte[] template2, int size2, out bool matched)
		{
			matched = false;
			if (!IsReadable(template1, size1) || !IsReadable(template2, size2) || size1 != size2)
			{
				return UFM_STATUS.UFM_ERR_INVALID_TEMPLATE;
			}
			int ridgeBlocks = 0, agreeing = 0;
			for (int i = 1; i < size1; i++)
			{
				if (template1[i] == 0 && template2[i] == 0)
				{
					continue;
				}
				ridgeBlocks++;
				int difference = Math.Abs(template1[i] - template2[i]);
				if (template1[i] != 0 && template2[i] != 0 && Math.Min(difference, 180 - difference) <= MAX_ANGLE)
				{
					agreeing++;
				}
			}
			int score = ridgeBlocks == 0 ? 0 : 100 * agreeing / ridgeBlocks;
			matched = score >= 40 + 8 * SecurityLevel;
			return UFM_STATUS.UFM_OK;
		}

		private static bool IsReadable(byte[] template, int size)
		{
			return template != null && size > 1 && size <= template.Length && size == 1 + template[0] * template[0];
		}

		public static void GetErrorString(UFM_STATUS status, out string message)
		{
			switch (status)
			{
				case UFM_STATUS.UFM_OK:
					message = "OK";
					break;
				case UFM_STATUS.UFM_ERR_INVALID_TEMPLATE:
					message = "The template cannot be read";
					break;
				default:
					message = "Unknown error " + (int)status;
					break;
			}
		}
	}
}
