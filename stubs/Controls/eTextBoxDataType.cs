// Stand-in for CalreVo.Controls.eTextBoxDataType of the maker's controls library (not to be had):
// the kind of value a VSTextBox takes. The monitor's frmConfig uses Entier only.
namespace CalreVo.Controls
{
    public enum eTextBoxDataType
    {
        Texte,
        Entier
    }
}
