/*
 * Stand-in for Zwicker_Dll, the native loudness library that Zwicker_Dll_Wrapper imports, which
 * can't be had here. It is NOT ISO 532-1 loudness: it is a plain model that computes from the
 * samples, block after block, keeping its state across blocks until exit_Zwicker.
 *
 * For each output value (sampleRateFilterBank / sampleRateZwicker input samples) it takes the
 * level of 21 one-Bark bands (second-order band-pass filters, mean square smoothed over 10 ms)
 * against the full-scale level (the level of a signal whose RMS is 1.0), the specific loudness of
 * each band from its level by a power law, the loudness in sone as their sum and the loudness
 * level in phon from the sone value. The power law is scaled so that a 1 kHz tone's loudness
 * level equals its level in dB. The field type (free or diffuse) is not modelled.
 */
#include <math.h>
#include <stdlib.h>

#define BANDS 21
#define PI 3.14159265358979323846

typedef struct { double *ptrOnArray; int bound0; } array1dim;
typedef struct { double **ptrOnArray; int bound0; int bound1; } array2dim;

/* Band edges in Hz of the critical bands from 0 to 21 Bark. */
static const double edges[BANDS + 1] = {20, 100, 200, 300, 400, 510, 630, 770, 920, 1080, 1270,
    1480, 1720, 2000, 2320, 2700, 3150, 3700, 4400, 5300, 6400, 7700};

static struct {
    int ready;
    double downFactor, fullScale, smoothing, scale;
    /* band-pass y = b0 (x - x2) - a1 y1 - a2 y2 */
    double b0[BANDS], a1[BANDS], a2[BANDS];
    double x1[BANDS], x2[BANDS], y1[BANDS], y2[BANDS], meanSquare[BANDS];
} z;

/* |H(f)| of band k's filter */
static double gain(int k, double f, double sampleRate)
{
    double w = 2 * PI * f / sampleRate;
    double nr = z.b0[k] * (1 - cos(2 * w)), ni = z.b0[k] * sin(2 * w);
    double dr = 1 + z.a1[k] * cos(w) + z.a2[k] * cos(2 * w), di = -z.a1[k] * sin(w) - z.a2[k] * sin(2 * w);
    return sqrt((nr * nr + ni * ni) / (dr * dr + di * di));
}

/* Loudness level in phon of a loudness in sone. */
static double phon(double sone)
{
    return sone >= 1 ? 40 + 10 * log2(sone) : 40 * pow(sone + 0.0005, 0.35);
}

int init_Zwicker(double sampleRateFilterBank, double sampleRateZwicker, double fullScale, int blockSizeFilterBank)
{
    int k;
    double oneKHz = 0;
    z.ready = 0;
    if (sampleRateFilterBank <= 0 || sampleRateZwicker <= 0 || sampleRateZwicker > sampleRateFilterBank || blockSizeFilterBank <= 0)
        return 0;
    z.downFactor = sampleRateFilterBank / sampleRateZwicker;
    z.fullScale = fullScale;
    z.smoothing = exp(-1 / (0.01 * sampleRateFilterBank));
    for (k = 0; k < BANDS; k++) {
        double centre = sqrt(edges[k] * edges[k + 1]);
        double w = 2 * PI * centre / sampleRateFilterBank;
        double alpha = sin(w) * (edges[k + 1] - edges[k]) / (2 * centre);
        /* a band that the sample rate can't hold stays silent */
        z.b0[k] = centre < 0.45 * sampleRateFilterBank ? alpha / (1 + alpha) : 0;
        z.a1[k] = -2 * cos(w) / (1 + alpha);
        z.a2[k] = (1 - alpha) / (1 + alpha);
        z.x1[k] = z.x2[k] = z.y1[k] = z.y2[k] = z.meanSquare[k] = 0;
    }
    /* Specific loudness is scale * intensity^log10(2), so 10 dB more doubles it; the scale puts
       a 1 kHz tone of L dB at 2^((L - 40) / 10) sone, that is L phon. */
    for (k = 0; k < BANDS; k++)
        oneKHz += pow(gain(k, 1000, sampleRateFilterBank), 2 * log10(2));
    z.scale = oneKHz > 0 ? 1 / (16 * oneKHz) : 1;
    z.ready = 1;
    return 1;
}

void calc_Zwicker(array1dim *wavSamples, int offset, int numberOfSamples, char fieldType,
    array1dim *resultLoudness, array1dim *resultVolumeLevel, array2dim *resultSpecificLoudness)
{
    int i, k, j = 0;
    int count, next;
    if (!z.ready)
        return;
    count = (int)(numberOfSamples / z.downFactor);
    next = (int)(z.downFactor) - 1;
    for (i = 0; i < numberOfSamples && j < count; i++) {
        double x = wavSamples->ptrOnArray[offset + i];
        for (k = 0; k < BANDS; k++) {
            double y = z.b0[k] * (x - z.x2[k]) - z.a1[k] * z.y1[k] - z.a2[k] * z.y2[k];
            z.x2[k] = z.x1[k];
            z.x1[k] = x;
            z.y2[k] = z.y1[k];
            z.y1[k] = y;
            z.meanSquare[k] = z.smoothing * z.meanSquare[k] + (1 - z.smoothing) * y * y;
        }
        if (i == next) {
            double sone = 0;
            for (k = 0; k < BANDS; k++) {
                double intensity = pow(10, z.fullScale / 10) * z.meanSquare[k];
                double specific = z.scale * pow(intensity, log10(2));
                resultSpecificLoudness->ptrOnArray[k][j] = specific;
                sone += specific;
            }
            resultLoudness->ptrOnArray[j] = sone;
            resultVolumeLevel->ptrOnArray[j] = phon(sone);
            j++;
            next = (int)((j + 1) * z.downFactor) - 1;
        }
    }
}

void exit_Zwicker(void)
{
    z.ready = 0;
}

void malloc1dim(array1dim *structName, int index0)
{
    structName->ptrOnArray = calloc(index0, sizeof(double));
    structName->bound0 = index0;
}

void free1dim(array1dim *structName)
{
    free(structName->ptrOnArray);
    structName->ptrOnArray = NULL;
    structName->bound0 = 0;
}

void malloc2dim(array2dim *structName, int index0, int index1)
{
    int i;
    structName->ptrOnArray = calloc(index0, sizeof(double *));
    for (i = 0; i < index0; i++)
        structName->ptrOnArray[i] = calloc(index1, sizeof(double));
    structName->bound0 = index0;
    structName->bound1 = index1;
}

/* The wrapper passes the array and its row count. */
void free2dim(array2dim *structName, int index0)
{
    int i;
    for (i = 0; i < index0; i++)
        free(structName->ptrOnArray[i]);
    free(structName->ptrOnArray);
    structName->ptrOnArray = NULL;
    structName->bound0 = 0;
    structName->bound1 = 0;
}
