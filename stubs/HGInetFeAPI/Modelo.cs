// Stand-in for the invoicing provider's document model: only the types and members that the
// generator's Documentos.cs fills and reads.
using System;
using System.Collections.Generic;

namespace HGInetFeAPI.ModeloServicio.General
{
    public class Tercero
    {
        public string Identificacion { get; set; }
        public int IdentificacionDv { get; set; }
        public int TipoIdentificacion { get; set; }
        public int TipoPersona { get; set; }
        public int Regimen { get; set; }
        public string NombreComercial { get; set; }
        public string Departamento { get; set; }
        public string Ciudad { get; set; }
        public string Direccion { get; set; }
        public string Telefono { get; set; }
        public string Email { get; set; }
        public string PaginaWeb { get; set; }
        public string CodigoPais { get; set; }
        public string RazonSocial { get; set; }
        public string PrimerApellido { get; set; }
        public string SegundoApellido { get; set; }
        public string PrimerNombre { get; set; }
        public string SegundoNombre { get; set; }
        public string RegimenFiscal { get; set; }
        public string CodigoCiudad { get; set; }
        public string CodigoDepartamento { get; set; }
        public string CodigoPostal { get; set; }
        public string CodigoTributo { get; set; }
        public List<string> Responsabilidades { get; set; }
    }
}

namespace HGInetFeAPI.ModeloServicio
{
    public class Formato
    {
        public int Codigo { get; set; }
        public List<FormatoCampo> CamposPredeterminados { get; set; }
    }

    public class FormatoCampo
    {
        public string Descripcion { get; set; }
        public string Valor { get; set; }
        public string Ubicacion { get; set; }
    }
}

namespace HGInetFeAPI.ModeloServicio.Documentos
{
    using HGInetFeAPI.ModeloServicio.General;

    /// <summary>What an invoice and a credit note share.</summary>
    public abstract class DocumentoElectronico
    {
        public string CodigoRegistro { get; set; }
        public long Documento { get; set; }
        public string DocumentoRef { get; set; }
        public string NumeroResolucion { get; set; }
        public string Prefijo { get; set; }
        public DateTime Fecha { get; set; }
        public string Nota { get; set; }
        public string Moneda { get; set; }
        public int TipoOperacion { get; set; }
        public Tercero DatosObligado { get; set; }
        public Tercero DatosAdquiriente { get; set; }
        public decimal Valor { get; set; }
        public decimal ValorSubtotal { get; set; }
        public decimal ValorDescuento { get; set; }
        public decimal ValorIva { get; set; }
        public decimal ValorReteIva { get; set; }
        public decimal ValorImpuestoConsumo { get; set; }
        public decimal ValorReteFuente { get; set; }
        public decimal ValorReteIca { get; set; }
        public decimal Total { get; set; }
        public decimal Neto { get; set; }
        public Formato DocumentoFormato { get; set; }
        public List<DocumentoDetalle> DocumentoDetalles { get; set; }
        public string DataKey { get; set; }
    }

    public class Factura : DocumentoElectronico
    {
        public DateTime FechaVence { get; set; }
        public string Cufe { get; set; }
        public int FormaPago { get; set; }
        public int TerminoPago { get; set; }
    }

    public class NotaCredito : DocumentoElectronico
    {
        public DateTime FechaFactura { get; set; }
        public string CufeFactura { get; set; }
        public string Concepto { get; set; }
        public DateTime FechaFinFactura { get; set; }
    }

    public class DocumentoDetalle
    {
        public int Codigo { get; set; }
        public string ProductoCodigo { get; set; }
        public string ProductoNombre { get; set; }
        public string ProductoDescripcion { get; set; }
        public decimal Cantidad { get; set; }
        public decimal ValorUnitario { get; set; }
        public decimal ValorSubtotal { get; set; }
        public decimal ValorImpuestoConsumo { get; set; }
        public decimal ImpoConsumoPorcentaje { get; set; }
        public decimal ValorImpuestoConsumo2 { get; set; }
        public decimal ImpoConsumo2Porcentaje { get; set; }
        public decimal IvaValor { get; set; }
        public decimal IvaPorcentaje { get; set; }
        public decimal DescuentoValor { get; set; }
        public decimal DescuentoPorcentaje { get; set; }
        public string UnidadCodigo { get; set; }
        public decimal ReteFuenteValor { get; set; }
        public decimal ReteFuentePorcentaje { get; set; }
        public decimal ReteIcaValor { get; set; }
        public decimal ReteIcaPorcentaje { get; set; }
    }
}

namespace HGInetFeAPI.ModeloServicio.Respuesta
{
    public class DocumentoRespuesta
    {
        public string CodigoRegistro { get; set; }
        public DateTime FechaRecepcion { get; set; }
        public string Cufe { get; set; }
        public int IdEstado { get; set; }
        public int IdProceso { get; set; }
        public Error Error { get; set; }
    }

    public class Error
    {
        public string Mensaje { get; set; }
    }
}
