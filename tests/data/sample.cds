; Stand-in for a CX display data file (CDS): plain text read by stubs/native (FORMAT.md)
[header]
format=CX
fileType=49
hardName=CX2000
serialNo=27CX0815
comment=Line 2 display data
rate=1
rate125ms=4
time=1710576000,1710576001,1710576003,1710576004,1710576006,1710576007,1710576009,1710576010,1710576012,1710576013
time125ms=0,4,0,4,0,4,0,4,0,4
triggerNo=0
triggerTime=1710576000
trigTime125ms=0
alarmON=1
alarmLevels=4
crcStatus=0
userInfo=0
startFlag=0
stopFlag=0
batchFlag=0

[ch1]
ChId=001
chType=0
dataType=0
tag=FLOW
TagID=F1
Unit=m3/h
decPnt=1
min=0.0
max=50.0
dataMin=120,121,119,118,122,125,127,126,124,123
dataMax=124,125,123,121,126,129,130,129,128,126

[ch2]
ChId=002
chType=0
dataType=0
tag=LEVEL
TagID=L1
Unit=%
decPnt=0
min=0
max=100
dataMin=40,41,43,44,46,47,49,50,52,53
dataMax=41,43,44,46,47,49,50,52,53,55

[group1]
groupName=LINE 2
chIndx=0,1

[alarm1]
chNo=1
Level=1
kind=1
startNo=7
startTime=1710576010
startTime125=4
endNo=9
endTime=1710576013
endTime125=4

[event1]
dataNo=1
eventTime=1710576001
eventTime125=4
eventStr=Pump start
mssgNo=2
userInfo=0
userName=
