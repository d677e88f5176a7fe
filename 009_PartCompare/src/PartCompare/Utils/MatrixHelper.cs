/*
 * Provides 4x4 transform helpers for Solid Edge coordinate systems, stored as 16 doubles in
 * row-major order. GetTransformation reads the origin and three angles of a coordinate system,
 * builds a rotation with Rotation, lays it out with the origin as the last row, and returns the
 * inverse of that matrix. Inverse uses Resolve for an LU decomposition with partial pivoting and
 * Compute to solve one column at a time. Multiply and Equals work on the flat 16-element form, and
 * OneInTwo and TwoInOne convert it to and from a 2D array.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolidEdge.Part.Interop;

namespace PartCompare.Utils
{
    public class MatrixHelper
    {
        /// <summary>
        /// Returns a flat, row-major array of 16 doubles. For a row vector, the matrix built below
        /// applies the rotation and then adds the origin; the returned inverse undoes that.
        /// Example: origin (10, 0, 0) with all angles zero gives [1,0,0,0, 0,1,0,0, 0,0,1,0,
        /// -10,0,0,1].
        /// </summary>
        public static System.Array GetTransformation(ref CoordinateSystem cs)
        {
            object x = 0d;
            object y = 0d;
            object z = 0d;
            object psi = 0d;
            object theta = 0d;
            object phi = 0d;
            // Each out value is cast to double below, so each must come back as a boxed double.
            cs.GetOrientation(out x, out y, out z, out psi, out theta, out phi, Type.Missing, Type.Missing);
            // psi, theta and phi go straight into Math.Sin and Math.Cos, so they are taken as
            // radians.
            var rot = Rotation((double) psi, (double) theta, (double) phi);
            var res = Inverse(new double[][]
            {
                new[] {rot[0][0], rot[1][0], rot[2][0], 0},
                new[] {rot[0][1], rot[1][1], rot[2][1], 0},
                new[] {rot[0][2], rot[1][2], rot[2][2], 0},
                new[] {(double) x, (double) y, (double) z, 1}
            });
            var vec = new List<double>();
            vec.AddRange(res[0]);
            vec.AddRange(res[1]);
            vec.AddRange(res[2]);
            vec.AddRange(res[3]);
            return vec.ToArray();
        }

        /// <summary>
        /// Compares element by element with an absolute tolerance of 1e-6: 1.0 and 1.0000005 match,
        /// but 1.0 and 1.00001 do not. Arrays of different lengths never match.
        /// </summary>
        public static bool Equals(double[] arraya, double[] arrayb)
        {
            if (arraya.Length != arrayb.Length)
            {
                return false;
            }
            for (int i = 0; i < arrayb.Length; i++)
            {
                if (Math.Abs(arraya[i] - arrayb[i]) > 0.000001)
                {
                    return false;
                }
            }
            return true;
        }

        public static double[] Identity()
        {
            return new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 };
        }

        /// <summary>
        /// Computes the standard product A·B of two flat, row-major 4x4 matrices. Each input needs
        /// at least 16 elements, or OneInTwo throws.
        /// </summary>
        public static double[] Multiply(double[] arraya, double[] arrayb)
        {
            int dim = 4;
            // Starts at all zeros, so the k loop can add into each cell.
            double[,] result = new double[dim, dim];

            var matrixa = OneInTwo(arraya, dim);
            var matrixb = OneInTwo(arrayb, dim);

            for (int i = 0; i < dim; i++)
            {
                for (int j = 0; j < dim; j++)
                {
                    for (int k = 0; k < dim; k++)
                    {
                        result[i, j] += matrixa[i, k] * matrixb[k, j];
                    }
                }
            }

            return TwoInOne(result, dim);
        }

        private static T[,] OneInTwo<T>(T[] array, int dim)
        {
            T[,] matrix = new T[dim, dim];

            for (int i = 0; i < dim; i++)
            {
                for (int j = 0; j < dim; j++)
                {
                    // Element (i, j) comes from index i*dim + j; with dim 4, row 1 column 2 is
                    // index 6.
                    matrix[i, j] = array[i * dim + j];
                }
            }

            return matrix;
        }

        /// <summary>
        /// Reverses OneInTwo, using the same row-major index.
        /// </summary>
        private static T[] TwoInOne<T>(T[,] matrix, int dim)
        {
            T[] array = new T[dim * dim];

            for (int i = 0; i < dim; i++)
            {
                for (int j = 0; j < dim; j++)
                {
                    array[i * dim + j] = matrix[i, j];
                }
            }

            return array;
        }

        /// <summary>
        /// Returns the 3x3 matrix Rz(phi)·Ry(theta)·Rx(psi). Example: psi = theta = 0 and phi = π/2
        /// give the rows (0,-1,0), (1,0,0) and (0,0,1), a quarter turn about Z.
        /// </summary>
        public static double[][] Rotation(double psi, double theta, double phi)
        {
            var cos_psi = cos(psi);
            var cos_theta = cos(theta);
            var cos_phi = cos(phi);
            var sin_psi = sin(psi);
            var sin_theta = sin(theta);
            var sin_phi = sin(phi);

            return new[]
            {
                new[] {cos_phi * cos_theta, cos_phi * sin_psi * sin_theta - sin_phi * cos_psi, cos_phi * sin_theta * cos_psi + sin_phi * sin_psi},
                new[] {sin_phi * cos_theta, sin_phi * sin_psi * sin_theta + cos_phi * cos_psi, sin_phi * sin_theta * cos_psi - cos_phi * sin_psi},
                new[] {-sin_theta, cos_theta * sin_psi, cos_theta * cos_psi},
            };
        }

        /// <summary>
        /// Builds a jagged array of rows by cols with every element zero.
        /// </summary>
        public static double[][] Create(int rows, int cols)
        {
            double[][] result = new double[rows][];
            for (int i = 0; i < rows; ++i)
                result[i] = new double[cols];
            return result;
        }

        /// <summary>
        /// Finds the inverse one column at a time: column i is the solution of A·x = e_i, using the
        /// LU factors from Resolve.
        /// </summary>
        public static double[][] Inverse(double[][] matrix)
        {
            int n = matrix.Length;
            // Only the shape of this copy matters, since every element is overwritten below.
            double[][] result = Copy(matrix);

            int[] perm;
            int toggle;
            double[][] lum = Resolve(matrix, out perm, out toggle);
            if (lum == null)
                throw new System.InvalidOperationException("The matrix cannot be reverted.");

            double[] b = new double[n];
            for (int i = 0; i < n; ++i)
            {
                for (int j = 0; j < n; ++j)
                {
                    // perm[j] is the original row now at position j, so this builds the i-th unit
                    // vector in the pivoted row order that the factors expect.
                    if (i == perm[j])
                        b[j] = 1.0;
                    else
                        b[j] = 0.0;
                }

                double[] x = Compute(lum, b);
                // The solution becomes column i of the inverse.
                for (int j = 0; j < n; ++j)
                    result[j][i] = x[j];
            }
            return result;
        }

        private static double[][] Copy(double[][] matrix)
        {
            double[][] result = Create(matrix.Length, matrix[0].Length);
            for (int i = 0; i < matrix.Length; i++)
                for (int j = 0; j < matrix[i].Length; j++)
                    result[i][j] = matrix[i][j];
            return result;
        }

        /// <summary>
        /// Solves L·U·x = b from the packed factors of Resolve. It does forward substitution with
        /// L, whose unit diagonal is implied, then back substitution dividing by the diagonal of U.
        /// buffer is copied and left unchanged.
        /// </summary>
        private static double[] Compute(double[][] luMatrix, double[] buffer)
        {
            int dim = luMatrix.Length;
            double[] result = new double[dim];
            buffer.CopyTo(result, 0);
            for (int i = 1; i < dim; i++)
            {
                double sum = result[i];
                for (int j = 0; j < i; j++)
                    sum -= luMatrix[i][j] * result[j];
                result[i] = sum;
            }

            result[dim - 1] /= luMatrix[dim - 1][dim - 1];
            for (int i = dim - 2; i >= 0; i--)
            {
                double sum = result[i];
                for (int j = i + 1; j < dim; j++)
                    sum -= luMatrix[i][j] * result[j];
                result[i] = sum / luMatrix[i][i];
            }
            return result;
        }

        /// <summary>
        /// Does a Doolittle LU decomposition with partial pivoting on a copy of the matrix. The
        /// result packs U on and above the diagonal and the multipliers of L below it. permutation
        /// records which original row ended up at each position.
        /// </summary>
        private static double[][] Resolve(double[][] matrix, out int[] permutation, out int toggle)
        {
            int rows = matrix.Length;
            int cols = matrix[0].Length;
            if (rows != cols)
                throw new System.InvalidOperationException("The decomposition required square Matrix.");
            int n = rows;

            double[][] lum = Copy(matrix);

            permutation = new int[n];
            for (int i = 0; i < n; ++i)
                permutation[i] = i;

            toggle = 1;
            for (int j = 0; j < n - 1; ++j)
            {
                // Picks the row at or below j with the largest absolute value in column j.
                // Example: column values 0, 2 and -5 choose the third row, which gives multipliers
                // 0 and -0.4.
                double colMax = System.Math.Abs(lum[j][j]);
                int pRow = j;
                for (int i = j + 1; i < n; ++i)
                {
                    if (System.Math.Abs(lum[i][j]) > colMax)
                    {
                        colMax = System.Math.Abs(lum[i][j]);
                        pRow = i;
                    }
                }
                if (pRow != j)
                {
                    // Rows are swapped by reference, and the permutation is swapped with them so
                    // Inverse can build matching right-hand sides.
                    double[] rowPtr = lum[pRow];
                    lum[pRow] = lum[j];
                    lum[j] = rowPtr;

                    int tmp = permutation[pRow];
                    permutation[pRow] = permutation[j];
                    permutation[j] = tmp;
                    toggle = -toggle;
                }

                // After the largest-value search, a zero pivot means the whole column at and below
                // j is zero. No row is found, so the matrix is rejected as singular.
                if (lum[j][j] == 0.0)
                {
                    int tmp1 = -1;
                    for (int i = j + 1; i < n; ++i)
                    {
                        if (lum[i][j] != 0.0)
                            tmp1 = i;
                    }

                    if (tmp1 == -1)
                        throw new System.InvalidOperationException("The row swapping is failed.");

                    double[] rowPtr = lum[tmp1];
                    lum[tmp1] = lum[j];
                    lum[j] = rowPtr;

                    int tmp = permutation[tmp1];
                    permutation[tmp1] = permutation[j];
                    permutation[j] = tmp;

                    toggle = -toggle;
                }

                for (int i = j + 1; i < n; ++i)
                {
                    // Stores the multiplier in the slot for L, then removes the pivot row's share
                    // from the rest of row i.
                    lum[i][j] /= lum[j][j];
                    for (int k = j + 1; k < n; ++k)
                        lum[i][k] -= lum[i][j] * lum[j][k];
                }
            }
            return lum;
        }

        /// <summary>
        /// Thin wrappers over Math.Sin and Math.Cos, with angles in radians.
        /// </summary>
        private static double sin(double angle)
        {
            return Math.Sin(angle);
        }

        private static double cos(double angle)
        {
            return Math.Cos(angle);
        }
    }
}
