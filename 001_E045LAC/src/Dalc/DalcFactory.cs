/*
 * Creates the data-access compose by reflection. It loads the GenericClient type by its full name
 * from the executing assembly each time the property is read.
 */
using System;
using System.Reflection;

namespace E045LAC.Dalc
{
   public class DalcFactory
    {
        public ILiberacaoAcessoMobileCompose GetLibAcesso
        {
            get
            {
                String typeName = "E045LAC.Dalc.GenericClient.LiberacaoAcessoMobileCompose";
                return (ILiberacaoAcessoMobileCompose)Assembly.GetExecutingAssembly().CreateInstance(typeName);
            }
        }
    }
}
