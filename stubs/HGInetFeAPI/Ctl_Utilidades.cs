// Stand-in for the invoicing provider's client library and its service, which can't be had here.
// It makes no network call: each document gets its answer from its own content.
// The stand-in's own answer codes (db/ lists the states in v_fac_estado):
//   IdEstado 1 (Aceptado) with IdProceso 99, where the document's DataKey fits the call's serial and nit;
//   IdEstado 2 (Rechazado) with IdProceso 90, else, with Error.Mensaje saying why.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using HGInetFeAPI.ModeloServicio.Documentos;
using HGInetFeAPI.ModeloServicio.Respuesta;
using Newtonsoft.Json;

namespace HGInetFeAPI
{
    public static class Ctl_Utilidades
    {
        public const int ESTADO_ACEPTADO = 1;
        public const int ESTADO_RECHAZADO = 2;
        public const int PROCESO_ACEPTADO = 99;
        public const int PROCESO_RECHAZADO = 90;

        public static string Encriptar_SHA512(string texto)
        {
            using (SHA512 sha = SHA512.Create())
                return Hex(sha.ComputeHash(Encoding.UTF8.GetBytes(texto)));
        }

        /// <summary>
        /// url is ignored here; the provider's client would send the documents to that service
        /// address.
        /// </summary>
        public static List<DocumentoRespuesta> EnviarFactura(string url, string serial, string nit, List<Factura> documentos, ref string peticion, ref string tiempo)
        {
            return Enviar(serial, nit, documentos, ref peticion, ref tiempo);
        }

        public static List<DocumentoRespuesta> EnviarNotaCredito(string url, string serial, string nit, List<NotaCredito> documentos, ref string peticion, ref string tiempo)
        {
            return Enviar(serial, nit, documentos, ref peticion, ref tiempo);
        }

        private static List<DocumentoRespuesta> Enviar<T>(string serial, string nit, List<T> documentos, ref string peticion, ref string tiempo) where T : DocumentoElectronico
        {
            Stopwatch reloj = Stopwatch.StartNew();
            peticion = JsonConvert.SerializeObject(documentos);
            string llave = Encriptar_SHA512(serial + nit);
            List<DocumentoRespuesta> respuestas = new List<DocumentoRespuesta>();
            foreach (T documento in documentos)
            {
                bool aceptado = documento.DataKey == llave;
                respuestas.Add(new DocumentoRespuesta
                {
                    CodigoRegistro = documento.CodigoRegistro,
                    FechaRecepcion = DateTime.Now,
                    Cufe = Cufe(documento),
                    IdEstado = aceptado ? ESTADO_ACEPTADO : ESTADO_RECHAZADO,
                    IdProceso = aceptado ? PROCESO_ACEPTADO : PROCESO_RECHAZADO,
                    Error = new Error { Mensaje = aceptado ? "Documento aceptado" : "DataKey no corresponde al serial y nit del facturador" }
                });
            }
            tiempo = reloj.Elapsed.ToString();
            return respuestas;
        }

        private static string Cufe(DocumentoElectronico documento)
        {
            string datos = string.Concat(documento.Documento.ToString(CultureInfo.InvariantCulture),
                documento.Fecha.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture),
                documento.Total.ToString(CultureInfo.InvariantCulture),
                documento.DatosObligado?.Identificacion, documento.DatosAdquiriente?.Identificacion);
            using (SHA384 sha = SHA384.Create())
                return Hex(sha.ComputeHash(Encoding.UTF8.GetBytes(datos)));
        }

        private static string Hex(byte[] bytes)
        {
            StringBuilder hex = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
                hex.Append(b.ToString("x2"));
            return hex.ToString();
        }
    }
}
