using System;

namespace Mimenia.Common
{
    /// <summary>
    /// SigInfra Classe utilizada para validar informações no Sistema.
    /// </summary>
    public class SigInfra
    {
        /// <summary>
        /// Função responsável por consistir um campo do tipo string.
        /// </summary>
        /// <param name="tituloCampo">Título do campo a ser utilizado nas mensagens de consistência.</param>
        /// <param name="conteudoAux">Conteudo do campo.</param>
        /// <param name="qtdeCaracteresMin">Define a quantidade de caracteres mínimo. Se informado com 0, não irá considerar a consistência.</param>
        /// <param name="qtdeCaracteresMax">Define a quantidade de caracteres máximo. Se informado com 0, nã irá considerar a consistência.</param>
        /// <param name="indicObrigatorio">"S" ou "N" Define se o campo será de preenchimento obrigatório.</param>
        /// <param name="msgRet">Retorno de mensagem amigável que poderá ser disponibilizada para o usuário</param>
        /// <returns>Retorna True se o campo está OK ou False quando não estiver.</returns>
        public static bool ConsistirString(string tituloCampo, string conteudoAux, int qtdeCaracteresMin, int qtdeCaracteresMax, string indicObrigatorio, ref string msgRet)
        {
            try
            {
                string buffer = "";

                buffer = DBHelper.ToString(conteudoAux);
                // Quotes, angle brackets, parentheses, semicolons, percent, ampersand and plus are
                // stripped before any check, so lengths count only the remaining characters. For
                // example, "O'Neil" is measured as 6.
                buffer = RetirarCaspeta(buffer);

                // An empty or all-blank optional field passes before any length rule runs, so min
                // and max are never applied to blank input.
                if (indicObrigatorio == "N" && buffer.Trim() == "")
                {
                    return true;
                }

                if (buffer.Trim() == "")
                {
                    msgRet = "Preencha " + tituloCampo;
                    return false;
                }

                // A maximum of 0 or less switches the maximum check off, so a limit of 0 means "no
                // limit" rather than "must be empty".
                if (qtdeCaracteresMax > 0 && buffer.Length > qtdeCaracteresMax)
                {
                    msgRet = "Preencha " + tituloCampo + " com, no máximo, " + qtdeCaracteresMax + " caracteres.";
                    return false;
                }

                // The length is measured on the untrimmed text, so surrounding spaces count toward
                // both limits.
                if (qtdeCaracteresMin > 0 && buffer.Length < qtdeCaracteresMin)
                {
                    msgRet = "Preencha " + tituloCampo + " com, no mínimo, " + qtdeCaracteresMin + " caracteres.";
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                // Any failure, including a throw from the DBHelper conversions, is rethrown as a
                // plain Exception whose message carries the full text of the original exception.
                throw new Exception("Acesso a consistência de campos alfanuméricos não disponível (" + ex.ToString() + ").");
            }
        }

        /// <summary>
        /// Função responsável por consistir um campo do tipo inteiro.
        /// </summary>
        /// <param name="tituloCampo">Título do campo a ser utilizado nas mensagens de consistência.</param>
        /// <param name="conteudoAux">Conteudo do campo.</param>
        /// <param name="limiteMinimo">Define o limite mínimo que o campo deve conter. 0(zero) não considera o limite.</param>
        /// <param name="limiteMaximo">Define o limite máximo que o campo deve conter. 0(zero) não considera o limite.</param>
        /// <param name="indicObrigatorio">"S" ou "N" Define se o campo será de preenchimento obrigatório.</param>
        /// <param name="msgRet">Retorno de mensagem amigável que poderá ser disponibilizada para o usuário</param>
        /// <returns>Retorna True se o campo está OK ou False quando não estiver.</returns>
        public static bool ConsistirInteiro(string tituloCampo, string conteudoAux, int limiteMinimo, int limiteMaximo, string indicObrigatorio, ref string msgRet)
        {
            try
            {
                string buffer = "";
                buffer = DBHelper.ToString(conteudoAux);
                buffer = RetirarCaspeta(buffer);

                if (indicObrigatorio == "N" && buffer.Trim() == "")
                {
                    return true;
                }

                if (buffer.Trim() == "")
                {
                    msgRet = "Preencha " + tituloCampo;
                    return false;
                }

                // The search starts at index 1, so a dot in the first position is not caught here.
                // For example, ".5" passes this test and is left to Isnumeric.
                if (buffer.IndexOf(".", 1) > 0)
                {
                    msgRet = "O campo " + tituloCampo + " não permite a digitação de números com uso de separador de milhar(.)";
                    return false;
                }

                // A comma from index 1 on is rejected, so "1,5" fails here before the numeric
                // check is reached.
                if (buffer.IndexOf(",", 1) > 0)
                {
                    msgRet = "O campo " + tituloCampo + " não permite a digitação de números com casas decimais(,)";
                    return false;
                }

                // Isnumeric parses with the current culture's double rules, so text that gets this
                // far can still be a sign, an exponent or surrounding spaces.
                if (!Isnumeric(buffer))
                {
                    msgRet = "Preencha  " + tituloCampo + " com valor numérico.";
                    return false;
                }

                // A limit of 0 disables that bound, so a range that should start or end exactly at
                // zero cannot be enforced. For example, a minimum of 0 also lets -5 through.
                if (limiteMinimo != 0 && DBHelper.ToInt64(buffer) < limiteMinimo)
                {
                    msgRet = tituloCampo + " deve ser igual ou maior que " + limiteMinimo;
                    return false;
                }

                if (limiteMaximo != 0 && DBHelper.ToInt64(buffer) > limiteMaximo)
                {
                    msgRet = tituloCampo + " deve ser igual ou menor que " + limiteMaximo;
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Acesso a consistência de campos inteiros não disponível (" + ex.ToString() + ").");
            }
        }

        /// <summary>
        /// Função responsável por consistir um campo do tipo numérico. Como base de comparação deve-se utilizar duas casas decimais.
        /// </summary>
        /// <param name="tituloCampo">Título do campo a ser utilizado nas mensagens de consistência.</param>
        /// <param name="conteudoAux">Conteudo do campo.</param>
        /// <param name="limiteMinimo">Define o limite mínimo que o campo deve conter. 0(zero) não considera o limite.</param>
        /// <param name="limiteMaximo">Define o limite máximo que o campo deve conter. 0(zero) não considera o limite.</param>
        /// <param name="indicObrigatorio">"S" ou "N" Define se o campo será de preenchimento obrigatório.</param>
        /// <param name="msgRet">Retorno de mensagem amigável que poderá ser disponibilizada para o usuário</param>
        /// <returns>Retorna True se o campo está OK ou False quando não estiver.</returns>
        public static bool ConsistirNumero(string tituloCampo, string conteudoAux, double limiteMinimo, double limiteMaximo, string indicObrigatorio, ref string msgRet)
        {
            try
            {
                string buffer = "";
                buffer = DBHelper.ToString(conteudoAux);
                buffer = RetirarCaspeta(buffer);

                if (indicObrigatorio == "N" && buffer.Trim() == "")
                {
                    return true;
                }

                if (buffer.Trim() == "")
                {
                    msgRet = "Preencha " + tituloCampo;
                    return false;
                }

                // Only the dot is refused here. The comma is allowed as the decimal mark, so
                // "1234,56" reaches the numeric test while "1.234,56" does not.
                if (buffer.IndexOf(".", 1) > 0)
                {
                    msgRet = "O campo " + tituloCampo + " não permite a digitação de números com uso de separador de milhar(.)";
                    return false;
                }

                if (!Isnumeric(buffer))
                {
                    msgRet = "Preencha  " + tituloCampo + " com valor numérico.";
                    return false;
                }

                // As with whole numbers, a bound of exactly 0 is treated as "no bound".
                if (limiteMinimo != 0 && DBHelper.ToDouble(buffer) < limiteMinimo)
                {
                    msgRet = tituloCampo + " deve ser igual ou maior que " + limiteMinimo;
                    return false;
                }

                if (limiteMaximo != 0 && DBHelper.ToDouble(buffer) > limiteMaximo)
                {
                    msgRet = tituloCampo + " deve ser igual ou menor que " + limiteMaximo;
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Acesso a consistência de campos numéricos não disponível (" + ex.ToString() + ").");
            }
        }

        /// <summary>
        /// Função responsável por consistir um campo do tipo data.
        /// </summary>
        /// <param name="tituloCampo">Título do campo a ser utilizado nas mensagens de consistência (MENSAGEM DE SISTEMA.).</param>
        /// <param name="conteudoAux">Conteudo do campo.</param>
        /// <param name="dataMinima">Define a data mínima para comparação. "" não considera a consistência.</param>
        /// <param name="dataMaxima">Define a data máxima para comparação. "" não considera a consistência.</param>
        /// <param name="indicObrigatorio">"S" ou "N" Define se o campo será de preenchimento obrigatório.</param>
        /// <param name="msgRet">Retorno de mensagem amigável que poderá ser disponibilizada para o usuário</param>
        /// <returns>Retorna True se o campo está OK ou False quando não estiver.</returns>
        public static bool ConsistirData(string tituloCampo, string conteudoAux, string dataMinima, string dataMaxima, string indicObrigatorio, ref string msgRet)
        {
            try
            {
                string buffer = "";
                string dataMinimaAux = "";
                string dataMaximaAux = "";
                string bufferAux = "";
                buffer = DBHelper.ToString(conteudoAux);
                buffer = RetirarCaspeta(buffer);

                if (indicObrigatorio == "N" && buffer.Trim() == "")
                {
                    return true;
                }

                if (buffer.Trim() == "")
                {
                    msgRet = "Preencha " + tituloCampo;
                    return false;
                }

                // The length must be exactly 10, matching dd/mm/aaaa. For example, "1/1/2010"
                // fails here even though it is a date.
                if (buffer.Length != 10)
                {
                    msgRet = "Preencha " + tituloCampo + " com uma data válida, com 10 dígitos, no formato dd/mm/aaaa (Exemplo: 13/01/2010)";
                    return false;
                }

                // Isdate parses with pt-BR culture, so day comes before month. The position checks
                // below then enforce the fixed layout that the parse alone would not.
                if (!Isdate(buffer))
                {
                    msgRet = "Preencha " + tituloCampo + " com uma data válida, com 10 dígitos, no formato dd/mm/aaaa (Exemplo: 13/01/2010)";
                    return false;
                }

                if (!Isnumeric(buffer.Substring(0, 2)))
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um dia válido.";
                    return false;
                }

                if (DBHelper.ToInt64(buffer.Substring(0, 2)) < 1 || DBHelper.ToInt64(buffer.Substring(0, 2)) > 31)
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um dia entre 1 e 31.";
                    return false;
                }

                if (buffer.Substring(2, 1) != "/")
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um separador Dia/Mês válido.";
                    return false;
                }

                if (!Isnumeric(buffer.Substring(3, 2)))
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um mês válido.";
                    return false;
                }

                if (DBHelper.ToInt64(buffer.Substring(3, 2)) < 1 || DBHelper.ToInt64(buffer.Substring(3, 2)) > 12)
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um mês entre 1 e 12.";
                    return false;
                }

                if (buffer.Substring(5, 1) != "/")
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um separador Mês/Ano válido.";
                    return false;
                }

                if (!Isnumeric(buffer.Substring(6, 4)))
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um ano válido.";
                    return false;
                }

                // 01/01/0001 is let through as an exception to the 1900–2999 year range, so
                // DateTime.MinValue formatted as dd/MM/yyyy is accepted.
                if ((DBHelper.ToInt64(buffer.Substring(6, 4)) < 1900 || DBHelper.ToInt64(buffer.Substring(6, 4)) > 2999) && buffer != "01/01/0001")
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um ano entre 1900 e 2999.";
                    return false;
                }

                // A bound is applied only when it parses as a date. An empty or invalid dataMaxima
                // silently skips the check instead of failing.
                if (Isdate(dataMaxima))
                {
                    // The bound is read by position as dd/mm/aaaa and rebuilt as aaaammdd, so the
                    // comparison is numeric. For example, 13/01/2010 becomes 20100113. A bound
                    // that parses but is not in this layout would be sliced at the wrong
                    // positions.
                    dataMaximaAux = dataMaxima.Substring(6, 4) + dataMaxima.Substring(3, 2) + dataMaxima.Substring(0, 2);
                    bufferAux = buffer.Substring(6, 4) + buffer.Substring(3, 2) + buffer.Substring(0, 2);

                    // Both sides are yyyymmdd integers, so a larger number is always a later date.
                    if (DBHelper.ToInt64(bufferAux) > DBHelper.ToInt64(dataMaximaAux))
                    {
                        // The message shows the bound rebuilt in dd/mm/aaaa form.
                        dataMaximaAux = dataMaxima.Substring(0, 2) + "/" + dataMaxima.Substring(3, 2) + "/" + dataMaxima.Substring(6, 4);
                        msgRet = "O campo " + tituloCampo + "(" + buffer + ") não deve ser maior que " + dataMaximaAux + ".";
                        return false;
                    }
                }

                // The maximum is checked before the minimum, so an input that breaks both bounds
                // reports only the maximum.
                if (Isdate(dataMinima))
                {
                    dataMinimaAux = dataMinima.Substring(6, 4) + dataMinima.Substring(3, 2) + dataMinima.Substring(0, 2);
                    bufferAux = buffer.Substring(6, 4) + buffer.Substring(3, 2) + buffer.Substring(0, 2);

                    if (DBHelper.ToInt64(bufferAux) < DBHelper.ToInt64(dataMinimaAux))
                    {
                        dataMinimaAux = dataMinima.Substring(0, 2) + "/" + dataMinima.Substring(3, 2) + "/" + dataMinima.Substring(6, 4);
                        msgRet = "O campo " + tituloCampo + "(" + buffer + ") não deve ser menor que " + dataMinimaAux + ".";
                        return false;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Acesso a consistência de datas não disponível (" + ex.ToString() + ").");
            }
        }

        /// <summary>
        /// Função responsável por consistir um range de datas.
        /// </summary>
        /// <param name="tituloCampo">Título do campo a ser utilizado nas mensagens de consistência MENSAGEM DO SISTEMA.</param>
        /// <param name="conteudoauxDe">Conteudo do campo data início.</param>
        /// <param name="conteudoAuxAte">Conteudo do campo data final.</param>
        /// <param name="dataMinima">Define a data mínima para comparação. "" não considera a consistência.</param>
        /// <param name="dataMaxima">Define a data máxima para comparação. "" não considera a consistência.</param>
        /// <param name="diferencaDeAte">Define a diferença de dias que deve existir entre "de" e "até".</param>
        /// <param name="indicObrigatorio">"S" ou "N" Define se o campo será de preenchimento obrigatório.</param>
        /// <param name="msgRet">Retorno de mensagem amigável que poderá ser disponibilizada para o usuário</param>
        /// <returns>Retorna True se o range de datas está OK ou False quando não estiver.</returns>
        public static bool ConsistirRangeData(string tituloCampo, string conteudoauxDe, string conteudoAuxAte, string dataMinima, string dataMaxima, int diferencaDeAte, string indicObrigatorio, ref string msgRet)
        {
            try
            {
                string de = "";
                string ate = "";
                // msgRet is reset so that a value left from an earlier call is not returned
                // alongside a true result.
                msgRet = "";

                //Atenção - Inicio das consistências Padrão Data

                de = DBHelper.ToString(conteudoauxDe);
                ate = DBHelper.ToString(conteudoAuxAte);
                // Each end is validated alone first, with the same bounds and required flag. Range
                // rules below run only when both ends passed.
                if (!ConsistirData(tituloCampo + " (data inicial) ", de, dataMinima, dataMaxima, indicObrigatorio, ref msgRet))
                {
                    return false;
                }

                if (!ConsistirData(tituloCampo + " (data final) ", ate, dataMinima, dataMaxima, indicObrigatorio, ref msgRet))
                {
                    return false;
                }
                //Atenção - Fim das consistências Padrão Data

                //Atenção - Inicio das consistências Padrão de Range de datas
                if (de.Trim() != "" && ate.Trim() != "")
                {
                    // This relies on DBHelper.ToDateTime reading both strings the same way as the
                    // validated dd/mm/aaaa text.
                    if (DBHelper.ToDateTime(ate) < DBHelper.ToDateTime(de))
                    {
                        msgRet = tituloCampo + ": a data final (" + ate + ") não pode ser menor que a data inicial (" + de + ").";
                        return false;
                    }

                    // A limit of 0 or below turns off the span check.
                    if (diferencaDeAte != 0 && diferencaDeAte > 0)
                    {
                        int diferenca;
                        // The span is counted in whole days from start to end. For example,
                        // 01/01/2010 to 31/01/2010 gives 30, so a limit of 30 accepts it and a
                        // limit of 29 rejects it.
                        diferenca = DateDiff(DBHelper.ToDateTime(de), DBHelper.ToDateTime(ate));
                        // At this point end is never before start, so this sign flip only guards
                        // against a negative DateDiff result.
                        if (diferenca < 0) diferenca = diferenca * -1;
                        if (diferenca > diferencaDeAte)
                        {
                            msgRet = tituloCampo + ": diferença entre datas não pode ser superior a " + diferencaDeAte + " dias.";
                            return false;
                        }
                    }
                }
                //Atenção - Fim das consistências Padrão de Range de datas

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Acesso a consistência de datas (range) não disponível. (" + ex.ToString() + ").");
            }
        }

        /// <summary>
        /// Função responsável por consistir um campo do tipo hora.
        /// </summary>
        /// <param name="tituloCampo">Título do campo a ser utilizado nas mensagens de consistência (MENSAGEM DE SISTEMA.).</param>
        /// <param name="conteudoAux">Conteudo do campo.</param>
        /// <param name="limiteMinimo">Define o horario mínimo para comparação. "" não considera a consistência.</param>
        /// <param name="limiteMaximo">Define o horario máximo para comparação. "" não considera a consistência.</param>
        /// <param name="indicObrigatorio">"S" ou "N" Define se o campo será de preenchimento obrigatório.</param>
        /// <param name="msgRet">Retorno de mensagem amigável que poderá ser disponibilizada para o usuário</param>
        /// <returns>Retorna True se o campo está OK ou False quando não estiver.</returns>
        public static bool ConsistirHora(string tituloCampo, string conteudoAux, string limiteMinimo, string limiteMaximo, string indicObrigatorio, ref string msgRet)
        {
            try
            {
                string buffer = "";
                int hora, minuto, horaLimiteMaximo, minutoLimiteMaximo = 0;
                int horaLimiteMinimo, minutoLimiteMinimo = 0;

                buffer = DBHelper.ToString(conteudoAux);
                buffer = RetirarCaspeta(buffer);

                if (indicObrigatorio == "N" && buffer.Trim() == "")
                {
                    return true;
                }

                if (buffer.Trim() == "")
                {
                    msgRet = "Preencha " + tituloCampo;
                    return false;
                }

                // The length must be exactly 5, so "8:30" is refused and must be written as
                // "08:30".
                if (buffer.Length != 5)
                {
                    msgRet = "Preencha " + tituloCampo + " com uma hora válida, com 5 dígitos, no formato hh:mm (Exemplo: 08:30)";
                    return false;
                }

                if (!Isnumeric(buffer.Substring(0, 2)))
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir uma hora válida.";
                    return false;
                }

                // The hour must be 0–23, so "24:00" is refused.
                if (DBHelper.ToInt64(buffer.Substring(0, 2)) < 0 || DBHelper.ToInt64(buffer.Substring(0, 2)) > 23)
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir uma hora entre 0 e 23.";
                    return false;
                }

                if (buffer.Substring(2, 1) != ":")
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um separador hora/minuto válido.";
                    return false;
                }

                if (!Isnumeric(buffer.Substring(3, 2)))
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um minuto válido.";
                    return false;
                }

                if (DBHelper.ToInt64(buffer.Substring(3, 2)) < 0 || DBHelper.ToInt64(buffer.Substring(3, 2)) > 59)
                {
                    msgRet = "O campo " + tituloCampo + " deve possuir um minuto entre 0 e 59.";
                    return false;
                }

                // The bound is read by position as hh:mm without validation. A malformed bound
                // throws in Convert.ToInt32 and surfaces as the wrapped exception below.
                if (limiteMaximo != null && limiteMaximo.Trim() != "")
                {
                    hora = System.Convert.ToInt32(buffer.Substring(0, 2));
                    minuto = System.Convert.ToInt32(buffer.Substring(3, 2));

                    horaLimiteMaximo = System.Convert.ToInt32(limiteMaximo.Substring(0, 2));
                    minutoLimiteMaximo = System.Convert.ToInt32(limiteMaximo.Substring(3, 2));

                    // The hour is compared first and minutes only when the hours are equal. For
                    // example, with a maximum of 17:30, "17:45" fails on minutes and "18:00" fails
                    // on hours.
                    if (hora == horaLimiteMaximo)
                    {
                        if (minuto > minutoLimiteMaximo)
                        {
                            msgRet = "O campo " + tituloCampo + "(" + buffer + ") não deve ser maior que " + limiteMaximo + ".";
                            return false;
                        }
                    }
                    else if (hora > horaLimiteMaximo)
                    {
                        msgRet = "O campo " + tituloCampo + "(" + buffer + ") não deve ser maior que " + limiteMaximo + ".";
                        return false;
                    }
                }

                // The maximum is checked before the minimum, so an input outside both bounds
                // reports only the maximum.
                if (limiteMinimo != null && limiteMinimo.Trim() != "")
                {
                    hora = System.Convert.ToInt32(buffer.Substring(0, 2));
                    minuto = System.Convert.ToInt32(buffer.Substring(3, 2));

                    horaLimiteMinimo = System.Convert.ToInt32(limiteMinimo.Substring(0, 2));
                    minutoLimiteMinimo = System.Convert.ToInt32(limiteMinimo.Substring(3, 2));

                    if (hora == horaLimiteMinimo)
                    {
                        if (minuto < minutoLimiteMinimo)
                        {
                            msgRet = "O campo " + tituloCampo + "(" + buffer + ") não deve ser menor que " + limiteMinimo + ".";
                            return false;
                        }
                    }
                    else if (hora < horaLimiteMinimo)
                    {
                        msgRet = "O campo " + tituloCampo + "(" + buffer + ") não deve ser menor que " + limiteMinimo + ".";
                        return false;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Acesso a consistência de horas não disponível (" + ex.ToString() + ").");
            }
        }

        /// <summary>
        /// Função que irá retirar do conteudo da variável os caracteres considerados especiais.
        /// </summary>
        /// <param name="conteudo">Conteudo do campo.</param>
        /// <returns>Retorna o conteúdo do campo sem carcteres especiais. Ex.: ()'%&lt;&gt;;+.</returns>
        public static string RetirarCaspeta(string conteudo)
        {
            // Characters are copied one by one. The listed characters are dropped and every other
            // character, including a double quote, is kept.
            string buffer = "";

            // Only an exact empty string returns early. A null input would fail at
            // conteudo.Length.
            if (conteudo == "")
            {
                return "";
            }

            for (int i = 0; i <= conteudo.Length - 1; i++)
            {
                switch (conteudo.Substring(i, 1))
                {
                    case "'":
                        break;
                    case "<":
                        break;
                    case ">":
                        break;
                    case "(":
                        break;
                    case ")":
                        break;
                    case ";":
                        break;
                    case "%":
                        break;
                    case "&":
                        break;
                    case "+":
                        break;
                    default:
                        buffer = buffer + conteudo.Substring(i, 1);
                        break;
                }
            }

            return buffer;
        }

        /// <summary>
        /// Função que verifica se o conteúdo passado é uma data.
        /// </summary>
        /// <param name="conteudo">Conteudo do campo.</param>
        /// <returns>Retorna Verdadeiro se for uma data ou Falso se não for.</returns>
        public static bool Isdate(string conteudo)
        {
            try
            {
                // pt-BR culture fixes the day/month/year order, so "13/01/2010" parses and
                // "01/13/2010" does not.
                System.Globalization.CultureInfo cultureInfo = new System.Globalization.CultureInfo("pt-BR");

                if (conteudo == null)
                {
                    return false;
                }

                // The parsed value is thrown away. Only the fact that parsing did not throw is
                // returned.
                System.Convert.ToDateTime(conteudo, cultureInfo);

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Função que verifica se o conteúdo passado é do tipo numérico.
        /// </summary>
        /// <param name="conteudo">Conteudo do campo.</param>
        /// <returns>Retorna Verdadeiro se for do tipo numérico ou Falso se não for.</returns>
        public static bool Isnumeric(string conteudo)
        {
            try
            {
                if (conteudo == null)
                {
                    return false;
                }

                System.Convert.ToDouble(conteudo);

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Função que efetua o calculo da diferença entre duas datas.
        /// </summary>
        /// <param name="dataInicial">Data inicial.</param>
        /// <param name="dataFinal">Data final.</param>
        /// <returns>Retorna a quantidade de dias da diferença entre as datas.</returns>
        public static int DateDiff(DateTime dataInicial, DateTime dataFinal)
        {
            int diferenca;

            try
            {
                // TimeSpan.Days drops the part of a day left over, so a gap of 1 day and 23 hours
                // counts as 1.
                diferenca = dataFinal.Subtract(dataInicial).Days; // quantidade de dias de diferença..
            }
            catch
            {
                return 0;
            }

            return diferenca;
        }

        /// <summary>
        /// Retorna a quantidade de caracteres pedidos a partir da esquerda.
        /// </summary>
        /// <param name="param">string na qual será aplicada a função Left.</param>
        /// <param name="length">quantidade de caracteres para retornar da esquerda.</param>
        /// <returns>Retorna a quantidade de caracteres definido na parâmetro length.</returns>
        public static string Left(string param, int length)
        {
            //we start at 0 since we want to get the characters starting from the
            //left and with the specified lenght
            return param.Substring(0, length);
        }

        /// <summary>
        /// Retorna a quantidade de caracteres pedidos a partir da direita.
        /// </summary>
        /// <param name="param">string na qual será aplicada a função Right.</param>
        /// <param name="length">quantidade de caracteres para retornar da direita.</param>
        /// <returns>Retorna a quantidade de caracteres definido na parâmetro length.</returns>
        public static string Right(string param, int length)
        {
            //start at the index based on the lenght of the sting minus
            //the specified lenght
            return param.Substring(param.Length - length, length);
        }
    }
}
