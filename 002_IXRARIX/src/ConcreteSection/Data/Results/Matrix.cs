/*
 * Holds a rectangular grid of doubles as an immutable array of immutable rows. The constructor
 * checks once that there is at least one row, that no row is null and that every row has the same
 * non-zero length. Cells are read through the indexer and whole rows through GetRow. Equality
 * compares shape first and then each cell with DoubleUtility.Equals, and the hash uses only the
 * row count.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Results {
    /// <summary>
    /// Provides a super-lightweight immutable 2D representation of data.
    /// 
    /// It is sometimes useful to calculate certain things ahead of time,
    /// and allow a graphics class to use/look that info up without calculating anything.
    /// </summary>
    public class Matrix {
        /// <summary>
        /// The outer array is indexed by row and the inner by column, so mData[row][column] is one
        /// cell.
        /// </summary>
        private readonly ImmutableArray<ImmutableArray<double>> mData;

        public Matrix( IReadOnlyList<double>[] rows ) {
            if ( rows == null )
                throw new ArgumentNullException( nameof( rows ) );

            int nRows = rows.Length;
            if ( nRows == 0 )
                throw new ArgumentException( "Matrix cannot have zero rows." );

            if ( rows.Any( r => r == null ) )
                throw new ArgumentException( "Matrix cannot have null rows." );

            // The first row fixes the column count, and the loop below rejects any later row of
            // another length; for example, rows of 3, 3 and 2 values fail at row 2.
            int nCols = rows[0].Count;
            if ( nCols == 0 )
                throw new ArgumentException( "Matrix cannot have zero columns." );

            var builder = ImmutableArray.CreateBuilder<ImmutableArray<double>>( nRows );
            for ( int i = 0; i < nRows; i++ ) {
                if ( rows[i].Count != nCols )
                    throw new ArgumentException( $"Row {i} has a different number of columns than the first row." );

                // Each row is stored as an ImmutableArray, so the held values cannot be changed
                // through the matrix afterwards.
                builder.Add( rows[i].ToImmutableArray() );
            }
            mData = builder.ToImmutable();
        }

        public int RowCount { get { return mData.Length; } }
        /// <summary>
        /// Reading row 0 is valid because the constructor guarantees at least one row and equal row
        /// lengths.
        /// </summary>
        public int ColumnCount { get { return mData[0].Length; } }

        public double this[int row, int column] {
            get {
                if ( row < 0 || row >= RowCount || column < 0 || column >= ColumnCount )
                    throw new IndexOutOfRangeException( "Row or Column index is out of range." );
                return mData[row][column];
            }
        }

        public ImmutableArray<double> GetRow( int row ) {
            if ( row < 0 || row >= RowCount )
                throw new IndexOutOfRangeException( "Row index is out of range." );

            return mData[row];
        }

        public override bool Equals( object obj ) {
            return Equals( obj as Matrix );
        }

        /// <summary>
        /// Only the row count goes into the hash, so matrices that Equals treats as equal always
        /// hash alike, but every matrix with the same row count collides.
        /// </summary>
        public override int GetHashCode() {
            return RowCount;
        }

        public bool Equals( Matrix other ) {
            if ( (object)other == null )
                return false;

            if ( other.ColumnCount != ColumnCount )
                return false;

            if ( other.RowCount != RowCount )
                return false;


            for ( int row = 0; row < RowCount; row++ ) {
                for ( int col = 0; col < ColumnCount; col++ ) {
                    if ( !DoubleUtility.Equals( this[row, col], other[row, col] ) )
                        return false;
                }
            }

            return true;
        }

        public static bool operator ==( Matrix a, Matrix b ) {
            if ( ReferenceEquals( a, b ) )
                return true;

            if ( (object)a == null || (object)b == null )
                return false;

            return a.Equals( b );
        }

        public static bool operator !=( Matrix a, Matrix b ) {
            return !( a == b );
        }
    }
}
