using System.Collections.Generic;
using ReportGenNet.Extensions;

namespace ReportGenNet
{
	/// <summary>
	/// One measured object: its own attributes plus an ordered list of points. Attribute keys are
	/// bare codes without '$'.
	/// </summary>
	class ReportObject
	{
		private readonly string m_serial;
		private readonly string m_typeId;
		private readonly AttributeMap m_attr;
		private readonly List<PointData> m_points;
		
		/// <summary>
		/// Constructs a new report object
		/// </summary>
		/// <param name="serial"></param>
		/// <param name="typeId"></param>
		public ReportObject(string serial, string typeId)
		{
			m_serial = serial;
			m_typeId = typeId;
			m_attr = new AttributeMap();
			m_points = new List<PointData>();
		}

		// -------------------------------------------------------------------
		#region Properties
		
		/// <summary>
		/// The report object serial number (code 1120)
		/// </summary>
		public string Serial
		{
			get { return m_serial; }
		}

		/// <summary>
		/// The report object type id (code 1121)
		/// </summary>
		public string TypeId
		{
			get { return m_typeId; }
		}
		#endregion

		/// <summary>
		/// Add object level attribute
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		public void AddAttr(string name, string value)
		{
			m_attr[name] = value;
		}

		/// <summary>
		/// Gets an object attribute by key
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public string GetAttr(string key)
		{
			return m_attr.GetValue(key);
		}

		/// <summary>
		/// Gets an object attribute as a double FP value
		/// </summary>
		/// <param name="key"></param>
		/// <param name="dblVal"></param>
		/// <returns></returns>
		public bool GetAttrAsDouble(string key, out double dblVal)
		{
			return m_attr.GetValueAsDouble(key, out dblVal);
		}

		/// <summary>
		/// Expands all variables in a given string (here, only object-wide variables).
		/// </summary>
		/// <param name="s"></param>
		/// <returns></returns>
		public int ExpandVariables(ref string s, ref AttributeMap.Variable firstVar)
		{
			return m_attr.ExpandVariables(ref s, ref firstVar, GetVariableValue);
		}

		/// <summary>
		/// Adds a new point
		/// </summary>
		/// <returns></returns>
		public PointData AddPoint()
		{
			var pd = new PointData();
			m_points.Add(pd);
			return pd;
		}

		/// <summary>
		/// Gets number of points within this object.
		/// </summary>
		public int PointCount
		{
			get { return m_points.Count; }
		}

		/// <summary>
		/// Gets a point by its index
		/// </summary>
		/// <param name="pointIdx"></param>
		/// <returns></returns>
		public PointData GetPoint(int pointIdx)
		{
			// Throws ArgumentOutOfRangeException for an index outside 0 to PointCount - 1.
			return m_points[pointIdx];
		}

		/// <summary>
		/// Gets value of a variable given code and optional point index
		/// </summary>
		/// <param name="var"></param>
		/// <returns></returns>
		private bool GetVariableValue(ref AttributeMap.Variable var)
		{
			// Point variables use index 2 for the first point, matching ReportData.LookupValue.
			if(var.index >= 2)
			{
				int iPoint = var.index - 2;
				if(iPoint < PointCount)
					var.value = GetPoint(iPoint).GetAttr(var.code);
			}
			else
			{
				var.value = m_attr.GetValue(var.code);
			}
			// Always reports success; an unknown code or an index past the last point leaves value
			// unchanged.
			return true;
		}
	}
}
