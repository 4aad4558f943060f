/*
 * Carries one access-release row: status, IMEI, user, device, supplier, driver and company name.
 * Identity rests on the Id alone.
 */
using System;

namespace E045LAC.BusinessEntity
{
    public class Liberacao
    {
        public int Id { get; set; }
        public int Status { get; set; }
        public String Tipo { get; set; }
        public String IMEI { get; set; }
        public Usuario Usuario { get; set; }
        public Dispositivo Dispositivo { get; set; }
        public Pessoa Fornecedor { get; set; }
        public Pessoa Motorista { get; set; }

        public String EmpNomeEmpresa { get; set; }
    

        /// <summary>
        /// Two objects are equal only when both are exactly Liberacao, not a subclass, and their Id
        /// values match. All other fields are ignored.
        /// </summary>
        public override bool Equals(object obj)
        {
            if(obj != null && obj.GetType() == typeof(Liberacao))
                return this.Id == ((Liberacao)obj).Id;

            return false;
        }

        /// <summary>
        /// Follows Equals: equal Liberacao objects (same Id) hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            return this.Id.GetHashCode();
        }

        /// <summary>
        /// Builds every nested object up front, so readers never find these null. The row mapping
        /// keeps them whenever the matching column is null.
        /// </summary>
        public Liberacao()
        {
            this.Usuario = new Usuario();
            this.Dispositivo = new Dispositivo();
            Fornecedor = new Pessoa();
            Motorista = new Pessoa();
        }
    }
}
