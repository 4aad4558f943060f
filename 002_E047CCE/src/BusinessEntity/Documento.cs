/*
 * Carries the header data of one transport document; Dacte normalizes the text it stores, and
 * DataEmissaoStr derives its text from DataEmissao.
 */
using System;
using E047CCE.Helpers;

namespace E047CCE.BusinessEntity
{
    public class Documento
    {
        public int CTeId;
        public int DoctoTransporteId;
        public int Numero;
        public string Serie;
        public string ChaveCTE;
        public string Versao;
        public string InfModal;
        public int Modal;
        public DateTime? DataEmissao;
        public string PontoOperacao;
        public int TipoAmbienteSefaz;
        public string NavioViagem;
        public string CTAC;
        public string PortoOrigem;
        public string PortoDestino;

        public string Remetente;
        public string Recebedor;
        public string Destinatario;
        public string Expedidor;

        private string _dacte;
        public string Dacte
        {
            get { return _dacte ?? ""; }
            // Null, empty or blank input is stored as "", and backslashes become forward slashes,
            // so "a\b" is stored as "a/b"; the getter never returns null.
            set
            {
                if (string.IsNullOrWhiteSpace(value))
                {
                    _dacte = "";
                    return;
                }
                _dacte = value.Replace("\\", "/");
            }
        }

        private string _dataEmissaoStr;
        public string DataEmissaoStr {
            get {
                // Null when there is no issue date; otherwise day and month are zero-padded and
                // the "/" is the current culture's date separator.
                if (!DataEmissao.HasValue) return null;
                return DataEmissao.Value.ToString("dd/MM/yyyy");
            }
            set {
                _dataEmissaoStr = value;
            }                           
        }
    }
}
