Option Strict On
Option Explicit On

''' <summary>
''' Error codes for backup and restore. They are Int64 because values such as 101610000001
''' exceed the Int32 maximum of 2147483647.
''' </summary>
Module modtdBackup
    'Dieser Fehler wird ausgegeben, wenn die addBackup nicht mehr unterstützt wird
    Public Const TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI As Int64 = 101610000001
    'Dieser Fehler wird ausgegeben, wenn eine Habnext-Konfigurationsdatei nicht vorhanden ist
    Public Const TDBACKUP_ERR_NOCONFIGFILE As Int64 = 101610000002


    '-----------------------------------------
    '--      BACKUP FEHLER
    '-----------------------------------------
    'Dieser Fehler wird dann ausgegeben, wenn eine Backupdatei
    'defekt ist
    Public Const TDBACKUP_ERR_DEFEKTE_BUJ_DATEI As Int64 = 101600000001

    'Dieser Fehler tritt auf, wenn kein Sicherungspfad vorhanden ist
    Public Const TDBACKUP_ERR_CONFIG_NOSAVEPATH As Int64 = 101610000001
    'Dieser Fehler tritt auf, wenn kein zu nutzendes Backupmedium gewählt wurde
    Public Const TDBACKUP_ERR_CONFIG_NOBACKUPMEDIUM As Int64 = 101610000002
    'Dieser Fehler wird ausgegeben, wenn kein kompatibles Laufwerk mit oder ohne Medium vorhanden ist.
    Public Const TDBACKUP_ERR_CONFIG_INSERTOPTICALDISC As Int64 = 101610000003
    'Dieser Fehler wird ausgegeben, wenn keine Sicherungsmedium gefunden wurde z.B.:
    'wenn wurde der Pfad ungültig ist, eine DLT, keine CD im Laufwerk
    Public Const TDBACKUP_ERR_Backup_DEFEKT As Int64 = 101610000004
    'Dieser Fehler wird ausgegeben, wenn nicht genügend Rechte in der temp. Verzeichnisse vorhanden
    'sind
    Public Const TDBACKUP_ERR_Backup_NOWRITERIGHTSONTEMP As Int64 = 101610000005
    'Dieser Fehler wird ausgegeben, wenn der Benutzer versucht ein Backup von einer nicht WELROLOR-Datenbank
    'wiederherzustellen
    Public Const TDBACKUP_ERR_Backup_NOTTERRA As Int64 = 101600003003
    'Dieser Fehler wird dann ausgegeben, wenn keine Datei eines Sicherungssatz-Config des Backup-Anbieters
    'vorhanden ist
    Public Const TDBACKUP_ERR_SSC_FALSEFILE As Int64 = 101600004001

End Module
