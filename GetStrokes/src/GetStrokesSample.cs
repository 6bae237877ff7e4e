using System;
using System.Collections.Generic;
using System.Collections;
using System.Threading;
using System.IO;
using System.ServiceProcess;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.InkConverter;
using Evmetix.Live.PenAccess.Common;

namespace GetStrokes
{
    public class GetStrokesSample
    {
        static readonly string[] FileEndings = new string[] { ".pgc", ".pgc2", ".stf2", ".stf2cifrado" };
        static readonly string ProgressString = "**********";
        static IPen _currentPen = null;
        static IPen[] existingPens = null;
        static int _previousProgress = 0;
        static readonly string _info = "PELVALIA GET STROKES\n" +
                                       "Pen Access Framework, version: " +
                                       PenManager.Version + "\n";
        static Boolean _updateInfoResult = false;
        static string Directorio;
        static int i = 0;
        static bool borrarSTF2 = true;

  public static void arrancarServicio()
        {
            String serviceStatus;
            String servicioNombre = "Evmetix.PafWindowsService";
            ServiceController servicio = new ServiceController(servicioNombre);

            try
            {
                serviceStatus = servicio.Status.ToString();
            }
            catch (Exception e)
            {
                escribirLog("INFO: Servicio No encontrado. Instale PenDirector. [exception=" + e.Message + "]");
                // Blocks on console input when the service is missing, so an unattended run halts
                // here until a line is entered.
                Console.ReadLine();
                return;
            }

            escribirLog("Analizando Servicio: " + servicioNombre + " Service status : " + serviceStatus);

            // Start is attempted only from Stopped or StopPending; in other states, such as
            // Paused, the service is left as it is. WaitForStatus has no timeout, so this call
            // blocks until the service reports Running.
            if ((servicio.Status.Equals(ServiceControllerStatus.Stopped)) | (servicio.Status.Equals(ServiceControllerStatus.StopPending)))
            {
                // Start the service if the current status is stopped.
                try
                {
                    // Start the service, and wait until its status is "Running".
                    escribirLog("Arrancando el servicio...");
                    servicio.Start();
                    servicio.WaitForStatus(ServiceControllerStatus.Running);

                    // Display the current service status.
                    escribirLog("Estado del servicio " + servicio.Status.ToString());
                }
                catch (Exception e)
                {
                    escribirLog("Error arrancando el servicio: " + e.Message);
                }
            }
        }

        public static void Main(string[] args)
        {
            PenManager pm = null;
            int segundos = 0;
            string boligrafos = string.Empty;

          
            try
            {
                //Directorio de salida de los strokes
                if (args.Length == 0)
                    Directorio = Environment.CurrentDirectory + "\\..\\tmp\\"; //este fichero esta en debug/bin/.
                else
                    if (string.Compare(args[0], "noborrar")!=0)
                        Directorio = args[0];
                    else
                        Directorio = Environment.CurrentDirectory + "\\..\\tmp\\";
                //Comprobamos si debemos borrar los STF2 convertidos
                for (i = 0; i < args.Length; i++)
                {
                    // "noborrar" may appear in any position; ordinal comparison means only that
                    // exact lower-case spelling disables deleting the converted STF2 files.
                    if (string.Compare(args[i], "noborrar") == 0)
                    {
                        escribirLog("No borrar STF2");
                        borrarSTF2 = false; //No borramos los STF2 convertidos a PGC
                    }

                }

                arrancarServicio();

                escribirLog( _info);
                escribirLog( "Carpeta de destino de los strokes: " + Directorio);           
                
               
                // We need to have an instance of the PenManager to work with pens.
                // It simpliefies connection management, and generally speaking, it will 
                // constitute your main point of interaction with the Pen Access Framework (PAF). 
                pm = new PenManager();

                // -------------------------------------------------------------------------------
                // We need to be able to listen to new connections, because pens can arrive/leave 
                // range at any time during this session. Pen connection and disconnection events are 
                // fired only for pens that are properly connected to PAF. 
                pm.PenConnected += penManager_PenConnected;
                pm.PenDisconnected += penManager_PenDisconnected;
                // -------------------------------------------------------------------------------

                ClearPenInfo();

                // -------------------------------------------------------------------------------
                // Before you can work on a pen, PAF must have identified it as a proper PAF enabled pen.
                // It will establish the basics, such as a connection, but it will not perform any
                // real work until we instruct it to do so.

                try
                {
                    // Get all currently connected pens, that are already identified by PAF.
                    existingPens = pm.EnumeratePens();

                    boligrafos = string.Empty;
                    // Uses the shared static i, which the argument loop above also used; it is
                    // reset here before the loop.
                    for (i = 0; i < existingPens.Length; i++)
                    {
                        _currentPen = existingPens[i];
                        _updateInfoResult = UpdatePenInfo();
                        if (string.Compare(boligrafos, string.Empty) == 0)
                            boligrafos = _currentPen.GetId();
                        else
                            boligrafos = boligrafos + ", " + _currentPen.GetId();
                        // And listen to strokes
                        if (_currentPen != null && _updateInfoResult)
                        {
                            // Strokes are downloaded only for pens whose info was read and that
                            // support strokes; the pen clock is not set on this startup path.
                            ProceedStrokes();
                        }
                    }
                    if (existingPens.Length > 1)
                        escribirLog("INFO: Varios bolígrafos conectados " + boligrafos);


                }
                catch (Exception ex)
                {
                    ShowError("Pen enumeration failed on startup.\n", ex);
                }

                // -------------------------------------------------------------------------------

                while (true) //para que no se cierre nunca
                {
                    System.Threading.Thread.Sleep(1000); //esperamos explícitamente un segundo
                    segundos++;

                    //cada tres minutos miramos si seguimos conectados
                    //Los Bolígrafos Evmetix resiten (Sin conectarse al pdt) 20 horas apagado, 
                    // el pdt mide la bateria al conectarse.
                    // Los Bolígrafos AntoLive resiten (Sin conectarse al pdt) 20 dias apagado, no miden la batería.
                    // sin a remote tablet miden a 5 semanas el estado de la bateria
                    
                    if (segundos > 180) 
                    {
                        segundos = 0;

                        arrancarServicio();

                        // Re-enumeration only happens while some pen is current; after a
                        // disconnect it waits for the PenConnected event instead. Strokes are not
                        // downloaded here, only pen info is logged.
                        if (_currentPen == null)
                            escribirLog("INFO: Esperando bolígrafo");
                        else//Miramos todos los bolígrafos
                        {
                          try
                          {
                            existingPens = pm.EnumeratePens();

                            boligrafos = string.Empty;
                            for (i = 0; i < existingPens.Length; i++)//revisamos los bolígrafos conectados
                            {
                               _currentPen = existingPens[i];
                               UpdatePenInfo();
                               if (string.Compare(boligrafos, string.Empty)==0)
                                    boligrafos = _currentPen.GetId();
                               else
                                    boligrafos = boligrafos + ", " + _currentPen.GetId();
                            }
                            if (existingPens.Length > 1)
                                escribirLog("INFO: Varios bolígrafos conectados " + boligrafos);
                          }
                          catch (Exception ex)
                          {
                            ShowError("Pen enumeration failed.\n", ex);
                          }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // Reached only if setup fails, since the loop above never exits on its own.
                ShowError("Initialization failed. Application will not continue.", ex);
                Console.ReadKey(true);
            }
            finally
            {
                // -------------------------------------------------------------------------------
                if (pm != null)
                {
                    pm.PenConnected -= penManager_PenConnected;
                    pm.PenDisconnected -= penManager_PenDisconnected;
                }
                // -------------------------------------------------------------------------------
            }
        }

        //Detecta si el fichero esta cerrado y tiene contenido
        public static void convertirPGC(string fichero)
        {

            int maxAttempts = 5;

            
            int millisecondsTimeout = 1000;


            // Retries up to five times, one second apart, because the file may still be held open
            // by the writer. An ArgumentException is logged but not slept on, so the loop moves
            // straight to the next attempt.
            for (int attempts = 1; attempts <= maxAttempts; attempts++)
            {
                try
                {
                    escribirLog("Convirtiendo fichero a pgc");

                    using (var stfFile = File.Open(fichero, FileMode.Open))
                    using (var pgcFile = InkConverter.ConvertStfToPgc11(stfFile, ConversionOptions.NoPenletIdStrokes, "Evmetix Live Pen 2"))
                    {

                        if (pgcFile.Length == 0)
                        {
                            escribirLog("No strokes en el fichero stf file.");
                        }
                        else
                        {
                            // The output name swaps ".stf2" for "converted.pgc", e.g.
                            // "ID-123.stf2" becomes "ID-123converted.pgc". Any other ".stf2"
                            // inside the path would be replaced too.
                            using (var newFile = new FileStream(fichero.Replace(".stf2", "converted.pgc"), FileMode.Create))
                            {
                                pgcFile.Position = 0;
                                pgcFile.CopyTo(newFile);
                                escribirLog("Conversión a pgc realizada " + fichero.Replace(".stf2", "converted.pgc"));
                                // The source stream is closed before File.Delete so the open
                                // handle does not block deletion of the STF2.
                                stfFile.Close();
                                if (borrarSTF2)
                                {
                                    File.Delete(fichero);
                                    escribirLog("Fichero Borrado " + fichero);
                                }
                            }
                        }

                    }
                    // Reached after a conversion, or when the converter returns an empty stream;
                    // either way no further attempts are made.
                    return;
                }
                catch (ArgumentException aex)
                {
                    escribirLog("Conversion failed with message: " + aex.Message);
                }
                catch (Exception ex) when (attempts <= maxAttempts)
                {
                    escribirLog("Intento de lectura " + attempts + " File operation failed with message: " + ex.Message);
                    Thread.Sleep(millisecondsTimeout);
                }
            }
        }



        private static void ProceedStrokes()
        {
            _previousProgress = 0;


            // Please experiment with both synchronous and asynchronous methods to gain experience
            // for what is the most relevant use in your application.
            GetSynchronusStrokes(_currentPen);
        }

        /// <summary>
        /// Get strokes synchronusly - This way is limited by the native buffer of 100KB here, because
        /// it will take the buffer while we save it to memory but it gives an easy way of doing it.
        /// The strokes is removed after the function returns. However, if an exception is thrown
        /// strokes are not removed. This will result in duplicated strokes.
        /// </summary>
        /// <param name="pen">currently connected to PC</param>
        static void GetSynchronusStrokes(IPen pen)
        {
            try
            {
                // -------------------------------------------------------------------------------
                // Get strokes synchronusly
                pen.Progress += OnProgress;
                // Synchronous retrieval blocks until all strokes are read; RemoveStrokes below
                // only runs if saving succeeds, so a failure leaves the strokes on the pen and
                // they are downloaded again next time.
                IPenData[] penStrokes = pen.PenStrokes.GetStrokes();
                // SaveStrokesToFile wraps any per-object failure in a new exception, which skips
                // RemoveStrokes and lands in the catch below.
                SaveStrokesToFile(penStrokes);
                // Clear strokes on pen when strokes are synchronusly retrieved from pen.
                // An exception thrown will result in non removed strokes.
                pen.PenStrokes.RemoveStrokes();
                // -------------------------------------------------------------------------------
            }
            catch (Exception ex)
            {
                ShowError("Failed to start getting strokes synchronously.", ex);
            }
            finally
            {
                // Unsubscribed in finally so each call leaves at most one OnProgress handler on
                // the pen, even after an error.
                pen.Progress -= OnProgress;
            }

        }

        /// <summary>
        /// Get strokes asynchronusly - Use this way to avoid size restrictions and user callbacks
        /// to remove strokes inside the callback
        /// </summary>
        /// <param name="pen">currently connected to PC</param>
        static void GetAsynchronusStrokes(IPen pen)
        {
            escribirLog("Started getting strokes asynchronously.");

            try
            {
                // -------------------------------------------------------------------------------
                // Get strokes asynchronusly
                pen.Progress += OnProgress;
                pen.PenStrokes.GetStrokes(OnEndGetStrokes, null);

                // When the asynchronus method is completed strokes are available in the delegate
                // OnEndGetStrokes.
                // -------------------------------------------------------------------------------
            }
            catch (Exception ex)
            {
                // On success the handler stays attached until OnEndGetStrokes removes it; here the
                // callback will not run, so it is removed now.
                pen.Progress -= OnProgress;
                ShowError("Failed to start getting strokes asynchronously.", ex);
            }
        }

        /// <summary>
        /// Delegate used when Getting strokes asynchronusly
        /// </summary>
        static void OnEndGetStrokes(CallbackResult result, IPen pen, IPenData[] penStrokes, object customObject)
        {
            // Detached first so the handler is gone whichever branch runs below.
            pen.Progress -= OnProgress;

            if (!result.Succeeded)
            {
                ShowError("Get strokes failed.", result.Error);
            }
            else
            {
                try
                {
                    SaveStrokesToFile(penStrokes);
                    //clear the pen from strokes to not have any dublicates.
                    pen.PenStrokes.RemoveStrokes();
                }
                catch (Exception ex)
                {
                    ShowError(ex.Message.ToString(), ex);
                }
            }
        }


        private static void SaveStrokesToFile(IPenData[] penStrokes)
        {
            // Empty arrays and a first object with no data both count as an empty pen; later
            // objects are not checked here. This path reads the pen's clock, so it can throw if
            // that property is unavailable.
            if (penStrokes.Length == 0 || penStrokes[0].GetDataSize() == 0)
            {
                escribirLog("INFO: Bolígrafo conectado: " + _currentPen.GetId().ToString() + 
                                          " - " + _currentPen.GetBatteryStatus().ToString() + "% de batería " + 
                                          ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.CurrentTime)).ToLocalTime() + 
                                          " - Bolígrafo Vacío");
            }
            else
            {
                string fichero = string.Empty;
                int j = 0;
                // Save each stroke object in the array.
                // To load the data back in to memory, the array of streams returned is a
                // printed like you understand it; ie, STF2.
                foreach (var data in penStrokes)
                {

                    try
                    {

                        // This way we can create different file formats if we chose so.
                        int fileFormat = (int)data.GetDataType();
                        // The file name is built from FileEndings, using the last ending for a
                        // data type past the end of the array. Ticks keep names distinct when
                        // one pen yields several stroke objects in the same second.
                        fichero = Directorio + "\\" + _currentPen.GetId() + "-" + DateTime.Now.Ticks + FileEndings[Math.Min(fileFormat, FileEndings.Length - 1)];

                        // Runs for data types past the last ending; with four endings the
                        // highest index within FileEndings is 3.
                        if (fileFormat > FileEndings.Length - 1) //datos cifrados.
                        {
                            escribirLog("DATOS CIFRADOS..");
                            using (var file = File.Create(fichero))
                            {
                                data.GetAsStream().CopyTo(file);
                            }
                            escribirLog("Trazos guardados ( " + fichero + " ).");
                            continue;
                        } else
                        {
                            //tamaños de ficheros con algo escrito a printerdot
                            // PGC + 1 = 53
                            // PGC2 +1 = 72
                            if (data.GetDataSize() != 53 && data.GetDataSize() != 72)
                            {
                                data.SaveToFile(fichero);
                                escribirLog("Trazos guardados ( " + fichero + " ).");
                                //Convertir a PGC
                                //Los fichers pgc no contienen fonocid por lo que no inteferiran con trazos hechos sobre fichas pendrive
                                if (fileFormat == 2) //Convertimos solo los ficheros STF2.
                                    convertirPGC(fichero);
                            }
                            else
                            {
                                continue;
                            }
                        }

                    }
                    catch (Exception ex)
                    {
                        throw new Exception("Error saving strokes to file: " + fichero + "." + ex.Message.ToString());
                    }
                    j++;
                }
            }
        }

        private static void OnProgress(IPen pen, int percent)
        {
            //si es 0 o no ha variado le salimos
            if (percent != 0 && _previousProgress != 10)
            {
                // Progress is drawn as ten asterisks, one per 10%. E.g. going from 30% to 70%
                // prints ProgressString.Substring(3, 4), four stars. Once _previousProgress
                // reaches 10 nothing more is drawn until ProceedStrokes resets it. A percent lower
                // than the last one makes lengthDiff negative and Substring throws.
                int curLength = percent / 10;
                int lengthDiff = curLength - _previousProgress;
                //recortamos 
                string s = ProgressString.Substring(_previousProgress, lengthDiff);
                _previousProgress = curLength;
                //si al recortar queda algo lo mostramos
                if (s != string.Empty)
                {
                    //pintamos lo que queme de la cadena.
                    Console.Write(s);
                }
            }
        }


        private static void ClearPenInfo()
        {
            if (_currentPen == null)
                escribirLog("INFO: Esperando bolígrafo");
        }

        private static void ShowError(string msg, Exception e)
        {
            escribirLog(msg);
            escribirLog("Message: " + e.Message);
            escribirLog("Stack Trace: " + e.StackTrace);
        }

        private static void EstablecerHoraBoligrafo()
        {
            try
            {
                DateTime horaBoligrafo = ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.CurrentTime)).ToLocalTime();
                escribirLog("Hora Boligrafo original: " + horaBoligrafo.ToLongTimeString());

                // The pen clock is written in UTC and read back with ToLocalTime, so both log
                // lines show local time.
                _currentPen.PenProperties.SetProperty(PropertyID.CurrentTime, DateTime.Now.ToUniversalTime());

                horaBoligrafo = ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.CurrentTime)).ToLocalTime();
                escribirLog("Hora Actualizada: " + horaBoligrafo.ToLongTimeString());

            }
            catch (Exception e)
            {
                escribirLog("Error al establecer la hora del bolígrafo: " + e.Message.ToString());
            }
        }

        private static bool UpdatePenInfo()
        {

            bool infoActualizada;
            try
            {
                //algunas caracteristicas quitadas para no tener que convertirlas antes

                ClearPenInfo();
                escribirLog ("Pen Type: " + _currentPen.GetPenType().ToString() + " Firmware: " + _currentPen.GetFirmareVersion().ToString());

                // The IPenStrokes check decides the return value; memory and page information are
                // optional and only logged when the pen offers them.
                if (!(_currentPen is IPenStrokes))
                {
                    escribirLog ("Strokes not supported.");
                    infoActualizada = false;
                    return infoActualizada;
                }

                IPenMemory penMemory = _currentPen as IPenMemory;
                if (penMemory != null)
                {
                    escribirLog ("Memoria usada " + penMemory.GetUsedMemory() + " bytes. Total:" + penMemory.GetTotalMemory().ToString() + " bytes");
                }

                IPenStrokesPages penStrokesPages = _currentPen as IPenStrokesPages;
                if (penStrokesPages != null)
                {
                    PageAddress[] pages = penStrokesPages.GetPageList();

                    if (pages.Length != 0)
                    {
                        escribirLog("\nAvailable pages:");

                        foreach (var page in pages)
                        {
                            escribirLog(page.ToString());
                        }
                    }
                }

                // Reading the pen's clock here can throw; that counts as a failure and stops
                // strokes from being downloaded for this pen.
                escribirLog("INFO: Bolígrafo conectado: " + _currentPen.GetId().ToString() + " - " + _currentPen.GetBatteryStatus().ToString() + "% de batería " + ((DateTime)_currentPen.PenProperties.GetProperty(PropertyID.CurrentTime)).ToLocalTime());
                infoActualizada = true;

            }
            catch (Exception ex)
            {
                ShowError("Failed to retrieve some pen information.", ex);
                infoActualizada = false;
            }

            return infoActualizada;
        }

   

        private static void penManager_PenConnected(IPen pen)
        {
            // Pen events and the polling loop in Main share _currentPen, _updateInfoResult and
            // _previousProgress with no locking; whichever runs last decides which pen later
            // logging refers to.
            _currentPen = pen;

            escribirBoligrafoConectado(_currentPen.GetId().ToString());

            // -------------------------------------------------------------------------------
            // Make sure to add a test that the new pen has the necessary capabilities, for 
            // strokes and other for example, before using it.
            // -------------------------------------------------------------------------------

            _updateInfoResult = UpdatePenInfo();
            // The clock is set only when UpdatePenInfo succeeded, i.e. the pen supports strokes
            // and its details could be read. The comment below warns that setting the time affects
            // stored strokes, yet the clock is set here before ProceedStrokes downloads them.
            if (_updateInfoResult)
            {
                // -------------------------------------------------------------------------------
                // Establecemos la hora del boligrafo a la hora currente
                // ahora bien !! Al hacerlo se nos sobreescribirán los strokes
                // si bajamos los strokes aqui antes perderemos la hora
                // por lo que bajamos primero los strokes y luego la hora
                EstablecerHoraBoligrafo();
                
                // You may automatically proceed with strokes at this point, 
                // or just let user click and do it when needed
                ProceedStrokes();
                // -------------------------------------------------------------------------------
            }
        }

        private static void penManager_PenDisconnected(IPen pen)
        {
            escribirLog ("INFO: Bolígrafo desconectado. " + pen.GetId().ToString());


            _currentPen = null;
            ClearPenInfo();

            // Note that you should not force close the pen right away upon disconnect, because you
            // may get a final connect/disconect before the interface is settled in new environment
        }

        private static void escribirLog(string texto)
        {
            Console.WriteLine(texto);
            try
            {
                // The path is relative to the working directory, so the log lands one level above
                // wherever the tool is started. The writer is opened and closed per message, so
                // the log always ends complete even if the process dies; if writing fails, the
                // message still reaches the console.
                StreamWriter sw = new StreamWriter("..\\GetStrokes.log", true); //para que se ejecute en IOT
                sw.WriteLine(DateTime.Now.ToString() + " " + texto);
                sw.Flush();
                sw.Close();
            }
            catch (Exception err)
            {
                Console.WriteLine(err.Message);
            }
        }

        private static void escribirBoligrafoConectado(string texto)
        {
            Console.WriteLine(texto);
            try
            {
                // Appends the bare pen id with no timestamp, once per PenConnected event, so a pen
                // that reconnects is listed again.
                StreamWriter sw = new StreamWriter("..\\" + "BoligrafosConectados.log", true);
                sw.WriteLine(texto);
                sw.Flush();
                sw.Close();
            }
            catch (Exception err)
            {
                Console.WriteLine(err.Message);
            }
        }

  
    }
}
