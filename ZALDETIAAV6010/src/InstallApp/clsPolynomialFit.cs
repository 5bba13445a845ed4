/*
 * Fits a least-squares polynomial y = c0 + c1·x + … + cn·x^n to points supplied one at a time.
 * Each point only updates running power sums of x and of y·x, so points themselves are never
 * stored. The first coefficient request after new data builds the normal-equation matrix from
 * those sums and solves it by Gaussian elimination with partial pivoting. All coefficients are
 * then cached until another point arrives. Setting Order erases every sum, so the order must be
 * chosen before any point is added.
 */
using System;

namespace ZALDETIA.AV6010.InstallApp
{
    class clsPolynomialFit
    {
        private const int MAX_POLY_ORDER = 15;
        /// <summary>
        /// One more than the highest order, i.e. 16, the most coefficients a fit can have.
        /// </summary>
        private const int MAX_ARRAY_SIZE = MAX_POLY_ORDER + 1;

        private int m_nPolynomialOrder = 2; // Default is 2
        public int Order
        {
            get { return m_nPolynomialOrder; }
            set
            {
                // Values below 1 are ignored, yet Initialize still runs, so even a rejected value
                // wipes the data; 20 is clamped to 15.
                if (value >= 1)
                {
                    m_nPolynomialOrder = (value < MAX_POLY_ORDER) ? value : MAX_POLY_ORDER;
                }
                Initialize();
            }
        }

        /// <summary>
        /// m_arrSumX[k] holds Σx^k for k up to 2·order (31 slots at order 15); m_arrSumYX[k] holds
        /// Σy·x^k for k up to order.
        /// </summary>
        private double[] m_arrSumX = new double[MAX_ARRAY_SIZE * 2 - 1];
        private double[] m_arrSumYX = new double[MAX_ARRAY_SIZE];
        private bool m_bPolyCoeffComputed;
        private int m_nNbrOfDataPoints;
        public int NbrOfDataPoints
        {
            get { return m_nNbrOfDataPoints; }
        }

        /// <summary>
        /// Augmented matrix: rows 0..order are the normal equations, and column order+1 holds their
        /// right-hand sides.
        /// </summary>
        private double[,] M = new double[MAX_ARRAY_SIZE, MAX_ARRAY_SIZE + 1]; //+1 so there is 1 extra column for storing solved constants
        private double[] m_arrPolyCoeff = new double[MAX_ARRAY_SIZE];

        public clsPolynomialFit()
        {
            m_nPolynomialOrder = 2;
            Initialize();
        }


        /// <summary>
        /// AddDataPoint(.)
        /// 
        /// IMPORTANT: the function call polyCoeff(.) can only be called after AddDataPoint(.)
        ///            has been called at least (m_NPolynomialOrder + 1) times.
        /// </summary>
        /// <param name="XValue"></param>
        /// <param name="YValue"></param>
        /// <returns></returns>
        public int addDataPoint(double XValue, double YValue)
        {
            // Example at order 2 with point (2, 5): m_arrSumX[0..4] grow by 1, 2, 4, 8, 16 and
            // m_arrSumYX[0..2] by 5, 10, 20.
            int maxPower = 2 * Order;
            double XValue2 = 1.0;
            m_bPolyCoeffComputed = false; // Must be recomputed if datapoints are added
            m_arrSumX[0] = m_arrSumX[0] + 1.0; // Accumulate # of points
            m_arrSumYX[0] = m_arrSumYX[0] + YValue; // Accumulate sum Yx

            for (int x = 1; x <= this.Order; x++) //Accumulate to (N-1) * 2 exponent
            {
                XValue2 = XValue2 * XValue;
                m_arrSumX[x] = m_arrSumX[x] + XValue2; //accumulate the summation of X to increasing exponent
                m_arrSumYX[x] = m_arrSumYX[x] + (YValue * XValue2);
            }
            // Powers above the order feed only the matrix entries, not the right-hand side.
            for (int x = Order + 1; x <= maxPower; x++)
            {
                XValue2 = XValue2 * XValue;
                m_arrSumX[x] = m_arrSumX[x] + XValue2; //accumulate the summation of X to increasing exponent
            }
            m_nNbrOfDataPoints++;
            return m_nNbrOfDataPoints;
        }

        /// <summary>
        /// AddDataArray(.)
        /// 
        /// IMPORTANT: the function call polyCoeff(.) can only be called after AddDataArray(.)
        ///            sucessfully store (m_NPolynomialOrder + 1) data points into memory.
        /// </summary>
        /// <param name="XValues"></param>
        /// <param name="YValues"></param>
        /// <param name="nNbrOfPoints"></param>
        /// <returns></returns>
        public int addDataArray(ref double[]XValues, ref double[] YValues, int nNbrOfPoints)
        {
            // A non-positive count or a too-short array adds nothing and simply returns the
            // current count.
            if ((nNbrOfPoints > 0) && (XValues.Length >= nNbrOfPoints) && (YValues.Length >= nNbrOfPoints))
            {
                for (int x = 0; x < nNbrOfPoints; x++)
                {
                    this.addDataPoint(XValues[x], YValues[x]);
                }
            }
            return (this.m_nNbrOfDataPoints);
        }



        /// <summary>
        /// polyCoeff(.)
        ///
        /// Using Least Square with AddDataPoint(.) and AddDataArray().
        ///
        /// </summary>
        /// <param name="exponentValue"></param>
        /// <returns></returns>
        public double polyCoeff(int exponentValue)
        {
            // Solve returns false with too few points, so the flag stays false and each later call
            // retries.
            if (!this.m_bPolyCoeffComputed)
            {
                m_bPolyCoeffComputed = Solve();
            }

            // An out-of-range exponent returns 0, which also matches the result when the fit could
            // not be solved.
            if (m_bPolyCoeffComputed && (exponentValue >= 0) && (exponentValue <= Order))
            {
                return (this.m_arrPolyCoeff[exponentValue]);
            }
            else
            {
                return (0);
            }
        }

        private void Initialize()
        {
            m_bPolyCoeffComputed = false;
            m_nNbrOfDataPoints = 0;
            // Indices ix and ix + 15 together clear slots 0..30 of m_arrSumX.
            for (int ix = 0; ix <= MAX_POLY_ORDER; ix++)
            {
                m_arrSumX[ix] = 0.0;
                m_arrSumX[ix + MAX_POLY_ORDER] = 0.0;
                m_arrSumYX[ix] = 0.0;
                m_arrPolyCoeff[ix] = 0.0;
            }

        }

        private void GaussSolve(int polyOrder)
        {
            int x = 0;
            int y = 0;
            int MaxRow = 0;
            int indx = 0;
            double temp = 0.0;
            int Columns = polyOrder + 1;

            // For each column, picks the row with the largest magnitude at or below the diagonal
            // as pivot, which limits rounding growth.
            for (y = 0; y <= polyOrder; y++)
            {
                MaxRow = y;
                temp = Math.Abs(M[MaxRow, y]);

                for (x = y + 1; x <= polyOrder; x++)
                {
                    if (temp < Math.Abs(M[x, y]))
                    {
                        MaxRow = x;
                        temp = Math.Abs(M[MaxRow, y]);
                    }
                }

                if (y < MaxRow)
                {
                    // Columns left of y are already zero in both rows, so the swap starts at y and
                    // runs through the right-hand column.
                    for (x = y; x <= Columns; x++)
                    {
                        temp = M[y, x];
                        M[y, x] = M[MaxRow, x];
                        M[MaxRow, x] = temp;
                    }
                }

                for (x = y + 1; x <= polyOrder; x++)
                {
                    // If every x is equal the pivot can reach zero, and the coefficients then come
                    // out as Infinity or NaN rather than an exception.
                    temp = M[x, y] / M[y, y];
                    M[x, y] = 0.0;
                    for (indx = y + 1; indx <= Columns; indx++)
                    {
                        M[x, indx] = M[x, indx] - (M[y, indx] * temp);
                    }
                }
            }

            // Back substitution runs from the last row up, reusing the higher-index coefficients
            // already solved.
            for (x = polyOrder; x >= 0; x--)
            {
                temp = M[x, Columns];
                for (y = x + 1; y <= polyOrder; y++)
                {
                    temp = temp - (M[x, y] * m_arrPolyCoeff[y]);
                }
                m_arrPolyCoeff[x] = temp / M[x, x];
            }

            m_bPolyCoeffComputed = true; // Already called and coefficients computed

        }


        private void BuildMatrix(int polyOrder)
        {
            // Example at order 2: row x is [S(x), S(x+1), S(x+2) | SYX(x)], so row 0 is [n, Σx,
            // Σx² | Σy].
            int Column = polyOrder + 1;
            for (int x = 0; x <= polyOrder; x++)
            {
                for (int y = 0; y <= polyOrder; y++)
                {
                    M[x, y] = m_arrSumX[x + y];
                }
                M[x, Column] = m_arrSumYX[x];
            }

        }

        /// <summary>
        /// Reloads only the right-hand column from the sums and leaves the coefficient part
        /// untouched.
        /// </summary>
        private void FinalizeMatrix(int polyOrder)
        {
            int Column = polyOrder + 1;
            for (int x = 0; x <= polyOrder; x++)
            {
                M[x, Column] = m_arrSumYX[x];
            }
        }

        private bool Solve()
        {
            // At least Order + 1 points are needed; at order 2, three points solve and two return
            // false.
            if (NbrOfDataPoints > Order)
            {
                BuildMatrix(Order);
                GaussSolve(Order);
                return (true);
            }
            else
            {
                return (false);
            }
        }
    }
}
