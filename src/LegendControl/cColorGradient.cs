using System;
using System.Drawing;

namespace LegendControl
{
	/// <summary>
	/// Holds one colour scheme and maps a value to a colour; which fields matter depends on the
	/// gradient type set last.
	/// </summary>
	public class cColorGradient
	{
		/// <summary>
		/// Specifies which form the Gradient takes
		/// </summary>
		public enum eGradientType
		{
			singleColor = 0,
			sequential = 1,
			diverging = 2,
			predefined = 3
		}
		
		/// <summary>
		///  Specifies where the value is a class bin or a numeric value
		/// </summary>
		public enum eValueType
		{
			values = 0,
			classes = 1
		}
		
		/// <summary>
		/// In diverging mode this base colour is the midpoint colour, so midColor and the single
		/// colour share storage.
		/// </summary>
		private System.Drawing.Color pBaseColor = System.Drawing.Color.White;
		private System.Drawing.Color pLowColor = System.Drawing.Color.White;
		private System.Drawing.Color pHighColor = System.Drawing.Color.Black;
		
		private double pLowVal = 0;
		private double pHighVal = 0;
		private double pMidVal = 0;
		
		private eGradientType pGradientType = eGradientType.singleColor;
		private eValueType pValType = eValueType.classes;

		private System.Drawing.Color[] pFixedColors ;
		
		/// <summary>
		/// Gets the gradient type.
		/// </summary>
		public eGradientType gradientType
		{
			get
			{
				return pGradientType;
			}
		}
		
		/// <summary>
		/// Gets or sets the value type.
		/// </summary>
		public eValueType valType
		{
			get
			{
				return pValType;
			}
			set
			{
				pValType = value;
			}
		}

		#region Methods
		/// <summary>
		/// Only the base colour and type change; low and high values and colours are kept for a
		/// later switch of type.
		/// </summary>
		public void setSingleColor (System.Drawing.Color baseColor)
		{
			pBaseColor = baseColor;
			pGradientType = eGradientType.singleColor;
		}
		
		public void setSequential(double lowVal, double highVal, System.Drawing.Color lowColor, System.Drawing.Color highColor)
		{
			pLowVal = lowVal;
			pHighVal = highVal;
			pLowColor = lowColor;
			pHighColor = highColor;
			pGradientType = eGradientType.sequential;
		}
		
		public void setDiverging(double lowVal, double midVal, double highVal, System.Drawing.Color lowColor, System.Drawing.Color midColor, System.Drawing.Color highColor)
		{
			pLowVal = lowVal;
			pMidVal = midVal;
			pHighVal = highVal;
			pLowColor = lowColor;
			pBaseColor = midColor;
			pHighColor = highColor;
			pGradientType = eGradientType.diverging;
		}

		/// <summary>
		/// The array is stored as given, so later changes to it by the caller show up in
		/// gradientColor.
		/// </summary>
		public void setPredefined(Color[] predefinedColors )
		{
            pGradientType = cColorGradient.eGradientType.predefined;
            pFixedColors = predefinedColors;
		}
		
		/// <summary>
		/// Singlecolor ignores the value; sequential and diverging blend between the stored values;
		/// predefined uses the value as an index.
		/// </summary>
		public System.Drawing.Color gradientColor(double value)
		{
			switch(pGradientType)
			{
				case eGradientType.singleColor:
					return pBaseColor;
				case eGradientType.sequential:
					return sequentialGradientColor(value, pLowVal, pHighVal, pLowColor, pHighColor);
				case eGradientType.diverging:
					// A value equal to the midpoint takes the lower half, where rate reaches 1 and
					// gives exactly the base colour.
					if(value > pMidVal)
					{
						return sequentialGradientColor(value, pMidVal, pHighVal, pBaseColor, pHighColor);
					}
					else
					{
						return sequentialGradientColor(value, pLowVal, pMidVal, pLowColor, pBaseColor);
					}
				case eGradientType.predefined:
					// Convert.ToInt32 rounds half to even, so 2.5 picks index 2 and 3.5 picks
					// index 4; a value outside the array throws.
					return pFixedColors[Convert.ToInt32(value)];
				default:
					return pBaseColor;
			}
		}
		
		#endregion
		
		#region Interface
		/// <summary>
		/// Gets or sets the form the Gradient takes.
		/// </summary>
		public eGradientType schemeType
		{
			get
			{
				return pGradientType;
			}
			set
			{
				pGradientType = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the low value of the gradient.
		/// </summary>
		public double lowValue 
		{
			get
			{
				return pLowVal;
			}
			set
			{
				pLowVal = value;
			}
		}
		
		/// <summary>
		/// Returns or sets the middle value of the gradient.
		/// </summary>
		public double midValue
		{
			get
			{
				return pMidVal;
			}
			set
			{
				pMidVal = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the high value of the gradient.
		/// </summary>
		public double highValue
		{
			get
			{
				return pHighVal;
			}
			set
			{
				pHighVal = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the low color of the gradient.
		/// </summary>
		public System.Drawing.Color lowColor
		{
			get
			{
				return pLowColor;
			}
			set
			{
				pLowColor = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the middle color of the gradient.
		/// </summary>
		public System.Drawing.Color midColor
		{
			get
			{
				return pBaseColor;
			}
			set
			{
				pBaseColor = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the high color for the gradient.
		/// </summary>
		public System.Drawing.Color highColor
		{
			get
			{
				return pHighColor;
			}
			set
			{
				pHighColor = value;
			}
		}
		
		#endregion
		
		#region SchemeUtilityMethods

		#region gradientMethodsSimple
		/// <summary>
		/// Blends lowColor to highColor along a straight line in LUV space, so equal steps in value
		/// look like roughly equal steps in colour.
		/// </summary>
		public System.Drawing.Color sequentialGradientColor(double rate, double lowVal, double highVal, System.Drawing.Color lowColor, System.Drawing.Color highColor)
		{
			//calculate color in LUV color space
			double[] rgb1 = {lowColor.R,lowColor.G, lowColor.B};
			double[] xyz1 = libColor.colorConversion.RGBtoXYZ(rgb1);
			double[] luv1 = libColor.colorConversion.XYZtoLUV(xyz1);
			
			double[] rgb2 = {highColor.R ,highColor.G, highColor.B};
			double[] xyz2 = libColor.colorConversion.RGBtoXYZ(rgb2);
			double[] luv2 = libColor.colorConversion.XYZtoLUV(xyz2);
			
			//get new color
			double rate2 = (rate-lowVal)/(highVal-lowVal);
			// A range of no width gives the low colour below it and the high colour from it up.
			if (highVal == lowVal) { rate2 = (rate < highVal) ? 0 : 1; }
			//midpoint method
			double [] luv3 = new double[3];
			for (int i=0; i<3;i++){
				luv3[i] = luv1[i] + rate2*(luv2[i]-luv1[i]);
			}			
			
			double [] xyz4 = libColor.colorConversion.LUVtoXYZ(luv3);
			double [] rgb3 = libColor.colorConversion.XYZtoRGB(xyz4);
			// Convert.ToInt16 rounds to the nearest whole number and throws outside the short
			// range, so this happens before the clamp below.
			int red = Convert.ToInt16(rgb3[0]);
			int green = Convert.ToInt16(rgb3[1]);
			int blue = Convert.ToInt16(rgb3[2]);
			
			// Colours outside the RGB gamut come back below 0 or above 255; they are clamped
			// because Color.FromArgb throws outside 0 to 255.
			if (red < 0) {red = 0;}
			if (green < 0){green = 0;}
			if (blue < 0){blue = 0;}
			
			if (red > 255){red = 255;};
			if (green > 255){green = 255;};
			if (blue > 255){blue = 255;};
			
			Color newCol = Color.FromArgb(red, green, blue);
			
			return newCol;
		}
		#endregion
		
		#region cBrewerColor
		
		public enum eColorBrewerScheme
		{
			yellowToRed
		}

		
		/// <summary>
		/// Fixed yellow-to-red palettes for 5, 6 and 7 classes; thisClass is 0-based, and any other
		/// class count or class index gives black.
		/// </summary>
		public System.Drawing.Color brewerColor(int thisClass, int numClasses, eColorBrewerScheme cbscheme)
		{
			
			
			//if more color schemes are added could test for inputScheme at this point to test
			//for multiple types.
			switch(cbscheme){
				case eColorBrewerScheme.yellowToRed:
					switch(numClasses)
					{
						case 5:
							switch(thisClass)
							{
								case 0:
									return Color.FromArgb(255,255,178);
								case 1:
									return Color.FromArgb(254,204,92);
								case 2:
									return Color.FromArgb(253,141,60);
								case 3:
									return Color.FromArgb(240,59,32);
								case 4:
									return Color.FromArgb(189,0,38);
								default:
									return Color.Black;
							}
				   	 	case 6:
				   	 		switch(thisClass)
				   	 		{
				   	 			case 0:
				   	 				return Color.FromArgb(255,255,178);
				   	 			case 1:
				   	 				return Color.FromArgb(254,217,118);
				   	 			case 2:
				   	 				return Color.FromArgb(254,178,76);
								case 3:
									return Color.FromArgb(253,141,61);
								case 4:
									return Color.FromArgb(240,59,32);
								case 5:
									return Color.FromArgb(189,0,38);
								default:
									return Color.Black;						
				   	 		}
				   	 	case 7:
				   	 		switch(thisClass)
				   	 		{
								case 0:
									return Color.FromArgb(255,255,178);
								case 1:
									return Color.FromArgb(254,217,118);
								case 2:
									return Color.FromArgb(254,178,76);
								case 3:
									return Color.FromArgb(253,141,61);
								case 4:
									return Color.FromArgb(252,78,42);
								case 5:
									return Color.FromArgb(227,26,28);
								case 6:
									return Color.FromArgb(177,0,38);
								default:
									return Color.Black;	
				   	 		}
					   	 default:
					   	 	return Color.Black;
					}
				default:
					return Color.Black;
			}
		}
		#endregion
		
		#endregion
	}
}
