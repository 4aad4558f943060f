/*
 * Holds a person's or company's names and identity-document numbers; row mapping fills only
 * NomeFantasia.
 */
using System;

namespace E045LAC.BusinessEntity
{
    public class Pessoa
    {
        public String Nome { get; set; }
        public String NomeFantasia { get; set; }

        public String CNPJ { get; set; }

        public String CPF { get; set; }

        public String IE { get; set; }

        public String RG { get; set; }
    }
}
