/*
 * Describes one license: its kind, expiry date, channel count and model name. Code in this
 * assembly writes the values through the internal Set methods, and other callers read them through
 * get-only properties.
 */
using System;

namespace Dalnolix.VibraCHECK.Entity
{
	public class VckLic
	{
		// Nested Types
		public enum TipoDeLicencia : int
		{
			
			// Fields
			Permanente = 1,
			/// <summary>
			/// Temporal is 0, the enum's default value, so a VckLic whose SetLicencia never ran
			/// reports Temporal.
			/// </summary>
			Temporal = 0
		}

		// Methods
		public VckLic()
		{
		}

		internal void SetLicencia(TipoDeLicencia Value)
		{
		    this.m_Licencia = Value;
		}

		internal void SetFechaDeVencimiento(DateTime Value)
		{
		    this.m_FechaDeVencimiento = Value;
		}

		internal void SetCantidadDeCanales(int Value)
		{
		    this.m_CantidadDeCanales = Value;
		}

		internal void SetNombreDelModelo(string Value)
		{
		    this.m_NombreDelModelo = Value;
		}

		// Fields
		private TipoDeLicencia m_Licencia;
		/// <summary>
		/// Reads DateTime.MinValue until SetFechaDeVencimiento runs.
		/// </summary>
		private DateTime m_FechaDeVencimiento;
		/// <summary>
		/// Stored without range checks; zero or a negative count is kept as given.
		/// </summary>
		private int m_CantidadDeCanales;
		private string m_NombreDelModelo;

		// Properties
		public TipoDeLicencia Licencia
		{
		    get
		    {
		        return this.m_Licencia;
		    }
		}

		public DateTime FechaDeVencimiento
		{
		    get
		    {
		        return this.m_FechaDeVencimiento;
		    }
		}

		public int CantidadDeCanales
		{
		    get
		    {
		        return this.m_CantidadDeCanales;
		    }
		}

		public string NombreDelModelo
		{
		    get
		    {
		        return this.m_NombreDelModelo;
		    }
		}
	}
}
