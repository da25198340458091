/*
 * Holds one numbered named-licence option with its label and validity flag, all set by the
 * constructor and changeable afterwards.
 */
namespace CalreVo.Kernel
{
	using System.Security.Cryptography;
	using System.Windows.Forms;

	public class claOptionLN
	{
		public byte NumOption { get; set; }

		public string Libelle { get; set; }
		public bool Valide { get; set; }

		public claOptionLN(byte p_NumOption, string p_Libelle, bool p_Valide)
		{
			this.NumOption = p_NumOption;
			this.Libelle = p_Libelle;
			this.Valide = p_Valide;
		}
	}
}
