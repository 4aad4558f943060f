/*
 * Plain COM-visible data holders that HelperASP fills by deserializing a JWT's flattened claims,
 * so each property name has to match a claim key for its value to arrive.
 */
using System.Runtime.InteropServices;

namespace RALTAVAN.BusinessEntity
{
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class SelGerEntity
    {
        public string strTabela { set; get; }
        /// <summary>
        /// Gets its values from a claim that appears as a JSON array in the token payload.
        /// </summary>
        public string[] strCampos { set; get; }
        public string strCampo_id { set; get; }
        public string strCampo_desc { set; get; }
        public string strCampoValor { set; get; }
        public string strValor { set; get; }
        public string strWhereAdic { set; get; }
        public string sOperador { set; get; }
        public string sQtde_reg { set; get; }
        public string sTipo { set; get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class AuthEntity
    {
        public int UserId { get; set; }
        public int GrupoUsuarioId { get; set; }
    }
}
