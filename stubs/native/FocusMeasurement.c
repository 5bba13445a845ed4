/* Stand-in for FocusMeasurement.dll: an edge-based sharpness score of an 8-bit image, the mean
 * squared difference of horizontally neighbouring pixels (higher when sharper). */
double EvaluateFocus(const unsigned char *image, int width, int height)
{
    double sum = 0.0;
    long count = 0;
    if (!image || width < 2 || height < 1)
        return 0.0;
    for (int y = 0; y < height; y++) {
        const unsigned char *row = image + (long)y * width;
        for (int x = 1; x < width; x++) {
            double d = (double)row[x] - row[x - 1];
            sum += d * d;
            count++;
        }
    }
    return sum / count;
}
