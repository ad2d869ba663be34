using System;

namespace IXRARIX.Core.Geometry
{
    public partial class Vector2D
    {
        #region [Usings]

        /// <summary>
        /// dirección del vector tomando por referencia los ejes globales xyz
        /// </summary> 
        public enum ETVectorDirection
        {
            /// <summary>
            /// Vector en la dirección positiva de X
            /// </summary> 
            PLUS_X = 0,
            /// <summary>
            /// Vector en la dirección positiva de Y
            /// </summary>
            PLUS_Y,
            /// <summary>
            /// Vector en la dirección negativa de X
            /// </summary>
            MINUS_X,
            /// <summary>
            /// Vector en la dirección negativa de Y
            /// </summary>
            MINUS_Y,
            /// <summary>
            /// Vector en una dirección cualquiera
            /// </summary>
            ARBITRARY_DIRECTION
        };

        #endregion

        #region [Attributes]

        /// <summary>
        /// component X
        /// </summary>
        public double X;

        /// <summary>
        /// component Y
        /// </summary>
        public double Y;

        #endregion

        #region [Methods]
        #region [Operators]
        /// <summary>
        /// vector division by a scalar
        /// </summary>
        /// <param name="v">vector to be divided</param>
        /// <param name="scalar">scalar value to divide the vector</param>  		
        /// <returns>the vector divided by the corresponding scalar</returns> 
        public static Vector2D operator /(Vector2D v, double scalar)
        {
            // Division changes v in place and returns the same instance, so the caller's vector is
            // also changed.
            v.X = v.X / scalar;
            v.Y = v.Y / scalar;

            return v;
        }

        /// <summary>
        /// vector multiplication by a scalar
        /// </summary>
        /// <param name="v">vector to multiply</param>
        /// <param name="scalar">escalar value to multiply the vector</param> 		
        /// <returns> the vector multiply for its corresponding scalar</returns> 
        public static Vector2D operator *(Vector2D v, double scalar)
        {
            // Like division, multiplication changes the operand and returns it, not a new vector.
            // Use + or - when a new instance is needed.
            v.X = v.X * scalar;
            v.Y = v.Y * scalar;
            return v;
        }

        /// <summary>
        /// vector sum
        /// </summary>
        /// <param name="v1">First vector for the sum</param>
        /// <param name="v2">Second vector for the sum</param> 		
        /// <returns>the result of the sum of two vectors</returns>       
        public static Vector2D operator +(Vector2D v1, Vector2D v2)
        {
            return new Vector2D(v1.X + v2.X, v1.Y + v2.Y);
        }

        /// <summary>
        /// vector substration
        /// </summary>
        /// <param name="v1">First vector for the substraction</param>
        /// <param name="v2">Second vector for the substraction</param> 		
        /// <returns> the result of the substraction between two vectors</returns>       
        public static Vector2D operator -(Vector2D v1, Vector2D v2)
        {
            return new Vector2D(v1.X - v2.X, v1.Y - v2.Y);
        }

        /// <summary>
        /// vector Equals
        /// </summary>
        /// <param name="b1">First vector </param>
        /// <param name="b2">Second vector</param> 		
        /// <returns> boolean that determine if the First vector Equals First vector </returns>    
        public static bool operator ==(Vector2D b1, Vector2D b2)
        {
            // If both are null, or both are same instance, return true.
            if (System.Object.ReferenceEquals(b1, b2))
            {
                // This case covers both null and the same instance.
                return true;
            }

            // If one is null, but not both, return false.
            if (((object)b1 == null) || ((object)b2 == null))
            {
                return false;
            }

            // Return true if the fields match:
            return b1.Equals(b2);
        }

        /// <summary>
        /// vector not Equals
        /// </summary>
        /// <param name="b1">First vector </param>
        /// <param name="b2">Second vector</param> 		
        /// <returns> boolean that determine if the First vector not equals First vector </returns>     
        public static bool operator !=(Vector2D b1,
                                       Vector2D b2)
        {
            return !(b1 == b2);
        }

        #endregion
        /// <summary>
        /// vector Equals
        /// </summary>
        /// <param name="obj">vector</param>
        /// <returns>boolean that determine if the vector Equals vector </returns>  		       
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            // An exact type match is required, so a subclass instance never equals a base
            // instance.
            if (GetType() != obj.GetType())
                return false;

            Vector2D v2 = (Vector2D)obj;
            // Components are compared through DoubleUtility.Equals, which may use a tolerance.
            // Because of that, equal vectors can produce different hash codes below.
            if (!IXRARIX.Core.Utility.DoubleUtility.Equals(X, v2.X))
                return false;
            return IXRARIX.Core.Utility.DoubleUtility.Equals(Y, v2.Y);
        }

        /// <summary>
        /// gets the hashcode of the vector
        /// </summary>     
        /// <returns>an integer value that correspond to the hashcode of the vector </returns> 
        public override int GetHashCode()
        {
            // The hash is a product of the component hashes, so it does not depend on which
            // component holds which value.
            return X.GetHashCode() * Y.GetHashCode();
        }

        /// <summary>
        /// get the dot product betweem two vectors
        /// </summary>     
        /// <returns> The scalar value corresponding to the dot product </returns> 
        public double Dot(Vector2D v)
        {
            return X * v.X + Y * v.Y;
        }

        #region [NormalizationAndLength]
        /// <summary>
        /// normalize a vector. The length of the vector is 1
        /// </summary>
        /// <param name="tol">normalize with tolerance</param>
        public Vector2D Normalize(double tol)
        {
            double length = Length();
            // Length is checked against tol before dividing, so a near-zero vector throws instead
            // of producing NaN or huge components.
            if (IXRARIX.Core.Utility.DoubleUtility.IsZeroWithTolerance(length, tol))
                throw new System.Exception("El vector no tiene tamaño, imposible normalizarlo");

            X = X / length;
            Y = Y / length;
            // Normalizing changes this instance and returns it, which allows chaining.
            return this;
        }

        /// <summary >
        /// normalize a vector. The length of the vector is 1
        /// </summary>
        /// <Returns>the normalized vector</Returns>
        public Vector2D Normalize()
        {
            double length = Length();
            // This overload is the same as Normalize(tol) with the library default
            // DoubleUtility.Tolerance.
            if (IXRARIX.Core.Utility.DoubleUtility.IsZeroWithTolerance(length, Utility.DoubleUtility.Tolerance))
                throw new Exception("El vector no tiene tamaño, imposible normalizarlo");

            X = X / length;
            Y = Y / length;
            return this;
        }

        /// <summary>
        /// get normal vector's length
        /// </summary>
        /// <Returns>vector's length</Returns>
        public double Length()
        {
            return Math.Sqrt(X*X + Y*Y);
        }

        /// <summary>
        /// scales the vector by the factor len (coincident with the original line)
        /// </summary>
        /// <param name="len"> scale factor</param>
        /// <param name="tol"> for tolerance </param>
        /// <Returns> the scaled vector</Returns>
        public Vector2D Length(double len, double tol)
        {
            // Despite the name, this multiplies the current length by len rather than setting the
            // length to len, and tol is not used. For example, (3,4) with len 2 becomes (6,8),
            // which has length 10.
            Scale(len);
            return this;
        }

        /// <summary>
        /// Determines if the current vector is zero (all coordinates are 0)
        /// </summary>
        /// <Returns>Boolean: true if the vector is zero</Returns>
        public bool IsZero()
        {
            return IXRARIX.Core.Utility.DoubleUtility.IsZero(Length());
        }

        /// <summary>
        /// Determines if the current vector is zero (all coordinates are 0) with tolerance tol.
        /// </summary>
        /// <Returns>Boolean: true if the vector is zero</Returns>
        public bool IsZero(double tol )
        {

            // Length is never negative, so this tests whether the length is within tol of zero.
            if (Utility.DoubleUtility.EqualsWithTolerance(Length(), 0.0, tol))
                return true;
            return false;
        }

        /// <summary>
        /// escale a vector with a factor
        /// </summary>
        /// <param name="_factor">factor to scale vector</param>
        /// <Returns>scaled vector</Returns>
        public Vector2D Scale(double _factor)
        {
            X = X * _factor;
            Y = Y * _factor;
            return this;
        }
        #endregion
        /// <summary>
        /// determines if the vector is parallel to the x or y axis.
        /// </summary>
        /// <Returns> boolean value that determine if the vector is parallel to the x or y axis</Returns>
        public bool is_in_global_direction()
        {
            switch (direction())
            {
                case ETVectorDirection.PLUS_X: return true;
                case ETVectorDirection.MINUS_X: return true;
                case ETVectorDirection.PLUS_Y: return true;
                case ETVectorDirection.MINUS_Y: return true;
                default: return false;
            }
        }

        /// <summary>
        /// determines the direction of the vector.
        /// </summary>
        /// <Returns>an enum that indicate the direction of the vector</Returns>
        public ETVectorDirection direction()
        {
            // The Y component is checked first. A zero vector falls into this branch and reports
            // MINUS_X, because Math.Sign(0) is not positive.
            if (IXRARIX.Core.Utility.DoubleUtility.IsZero(Y))
                if (System.Math.Sign(X) > 0.0)
                    return ETVectorDirection.PLUS_X;
                else
                    return ETVectorDirection.MINUS_X;
            else if (IXRARIX.Core.Utility.DoubleUtility.IsZero(X))
                if (System.Math.Sign(Y) > 0.0)
                    return ETVectorDirection.PLUS_Y;
                else
                    return ETVectorDirection.MINUS_Y;

            return ETVectorDirection.ARBITRARY_DIRECTION;
        }

        /// <summary>
        /// get the product cross
        /// </summary>     
        /// <returns>an new vector in the direction of the perpendicula line</returns> 
        public Vector3D Cross(Vector2D v)
        {
            // For 2D vectors only the z component of the cross product can be non-zero. Its sign
            // gives the turn direction: positive when v is counter-clockwise from this vector.
            return new Vector3D(0.0, 0.0, X * v.Y - Y * v.X);
        }

        #endregion
    }
}
