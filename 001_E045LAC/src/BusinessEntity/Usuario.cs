/*
 * Holds a user's name, filled from the Usu_Nome column.
 */
using System;

namespace E045LAC.BusinessEntity
{
    public class Usuario
    {
        public String Nome { get; set; }
    }
}
