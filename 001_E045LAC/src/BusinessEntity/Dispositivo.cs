/*
 * Holds a device's model text, filled from the Modelo column.
 */
using System;

namespace E045LAC.BusinessEntity
{
    public class Dispositivo
    {
        public String Modelo { get; set; }
    }
}
